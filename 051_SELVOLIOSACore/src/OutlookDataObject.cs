/*
 * Wraps the data object of a drop, answers the virtual-file formats itself and passes every other
 * format through. File names are parsed from the descriptor's raw bytes. Contents are requested
 * from the COM IDataObject one index at a time; each returned stream or global memory block is
 * copied into a MemoryStream, and the medium is then released. A contents request reads the
 * descriptor first, because its item count decides how many indexes are fetched.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Text;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Liest aus einem Drop von Outlook-Anhängen (virtuelle Dateien) die Dateinamen ("FileGroupDescriptor"
    /// -> string[]) und die Inhalte ("FileContents" -> MemoryStream[], je Index über COM-IDataObject).
    /// Andere Formate reicht es an das Datenobjekt durch.
    /// </summary>
    public class OutlookDataObject
    {
        // FILEDESCRIPTOR: 72 bytes of fields before the file name of 260 characters.
        private const int FILEDESCRIPTOR_HEADER = 72;
        /// <summary>
        /// The name field holds 260 characters: 260 bytes in the ANSI descriptor and 520 in the
        /// Unicode one.
        /// </summary>
        private const int MAX_PATH = 260;

        private readonly System.Windows.Forms.IDataObject _dataObject;

        public OutlookDataObject(System.Windows.Forms.IDataObject dataObject)
        {
            _dataObject = dataObject;
        }

        public object GetData(string format)
        {
            switch (format)
            {
                // Both names give the same result, since the Unicode descriptor is read whenever
                // the drop has one.
                case "FileGroupDescriptor":
                case "FileGroupDescriptorW":
                    return GetFileNames();
                case "FileContents":
                    return GetFileContents(GetFileNames().Length);
                default:
                    return _dataObject.GetData(format);
            }
        }

        private string[] GetFileNames()
        {
            bool unicode = _dataObject.GetDataPresent("FileGroupDescriptorW");
            MemoryStream ms = _dataObject.GetData(unicode ? "FileGroupDescriptorW" : "FileGroupDescriptor") as MemoryStream;
            if (ms == null) return new string[0];
            byte[] bytes = ms.ToArray();
            // Layout: a 4-byte count, then one fixed-size record per file, each made of 72 header
            // bytes followed by the name field.
            int count = BitConverter.ToInt32(bytes, 0);
            int nameBytes = MAX_PATH * (unicode ? 2 : 1);
            List<string> names = new List<string>();
            for (int i = 0; i < count; i++)
            {
                // E.g. Unicode, second file (i = 1): 4 + 1 * (72 + 520) + 72 = 668, so its name
                // spans bytes 668 to 1187.
                int offset = 4 + i * (FILEDESCRIPTOR_HEADER + nameBytes) + FILEDESCRIPTOR_HEADER;
                // A record that is cut short ends the list early instead of reading past the end
                // of the array.
                if (offset + nameBytes > bytes.Length) break;
                string name = (unicode ? Encoding.Unicode : Encoding.Default).GetString(bytes, offset, nameBytes);
                // The rest of the fixed field after the first NUL is padding.
                int end = name.IndexOf('\0');
                names.Add(end >= 0 ? name.Substring(0, end) : name);
            }
            return names.ToArray();
        }

        private MemoryStream[] GetFileContents(int count)
        {
            MemoryStream[] streams = new MemoryStream[count];
            System.Runtime.InteropServices.ComTypes.IDataObject comDataObject = _dataObject as System.Runtime.InteropServices.ComTypes.IDataObject;
            for (int i = 0; i < count; i++)
            {
                if (comDataObject == null)
                {
                    // Without COM only the first content is reachable.
                    if (i == 0) streams[0] = _dataObject.GetData("FileContents") as MemoryStream;
                    continue;
                }
                // lindex picks the file; the tymed mask accepts either a stream or global memory,
                // whichever the source offers.
                FORMATETC format = new FORMATETC
                {
                    cfFormat = (short)DataFormats.GetFormat("FileContents").Id,
                    dwAspect = DVASPECT.DVASPECT_CONTENT,
                    lindex = i,
                    ptd = IntPtr.Zero,
                    tymed = TYMED.TYMED_ISTREAM | TYMED.TYMED_HGLOBAL
                };
                STGMEDIUM medium;
                comDataObject.GetData(ref format, out medium);
                // The medium now belongs to this code, so it is released in finally even when
                // copying it fails.
                try
                {
                    streams[i] = ReadMedium(medium);
                }
                finally
                {
                    ReleaseStgMedium(ref medium);
                }
            }
            return streams;
        }

        private static MemoryStream ReadMedium(STGMEDIUM medium)
        {
            MemoryStream ms = new MemoryStream();
            if (medium.tymed == TYMED.TYMED_ISTREAM)
            {
                IStream stream = (IStream)Marshal.GetObjectForIUnknown(medium.unionmember);
                System.Runtime.InteropServices.ComTypes.STATSTG stat;
                stream.Stat(out stat, 1);
                // The stream's reported size sets the buffer length, and one Read fills it from
                // the stream's current position; IntPtr.Zero skips reporting how many bytes were
                // read.
                byte[] buffer = new byte[stat.cbSize];
                stream.Read(buffer, buffer.Length, IntPtr.Zero);
                ms.Write(buffer, 0, buffer.Length);
            }
            else if (medium.tymed == TYMED.TYMED_HGLOBAL)
            {
                // The handle must be locked to get a readable pointer, and it is unlocked again
                // even if copying throws.
                IntPtr p = GlobalLock(medium.unionmember);
                try
                {
                    byte[] buffer = new byte[(int)GlobalSize(medium.unionmember)];
                    Marshal.Copy(p, buffer, 0, buffer.Length);
                    ms.Write(buffer, 0, buffer.Length);
                }
                finally
                {
                    GlobalUnlock(medium.unionmember);
                }
            }
            // Rewound so callers read from the start; a medium of any other kind yields an empty
            // stream.
            ms.Position = 0;
            return ms;
        }

        [DllImport("ole32.dll")]
        private static extern void ReleaseStgMedium(ref STGMEDIUM medium);

        [DllImport("kernel32.dll")]
        private static extern IntPtr GlobalLock(IntPtr hMem);

        [DllImport("kernel32.dll")]
        private static extern bool GlobalUnlock(IntPtr hMem);

        [DllImport("kernel32.dll")]
        private static extern UIntPtr GlobalSize(IntPtr hMem);
    }
}
