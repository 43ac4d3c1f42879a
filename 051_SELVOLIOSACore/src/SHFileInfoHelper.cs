/*
 * Wraps shell32 and user32 calls that turn files, paths and extensions into icons and bitmaps, and
 * scales any image into a square icon. Extension and path lookups go through SHGetFileInfo with a
 * SHFILEINFO buffer. Lookups by icon index first ask ExtractIconEx for the icon count and then
 * extract one handle. The Image-returning methods convert the icon to a bitmap, while the
 * Icon-returning methods also hand the raw handle back through an out parameter. An instance keeps
 * a list of handles in IconHandles, and OnDispose passes each of them to DestroyIcon.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Text;

namespace SELVOLIO.SA.Core
{
    public class SHFileInfoHelper
    {
        /// <summary>
        /// These values are OR'd straight into the SHGetFileInfo flags, so Large (0) adds no bit
        /// and keeps the shell's large icon, while Small (1) sets the small-icon bit. The
        /// ExtractIconEx callers instead use the value to pick which output array receives the
        /// handle.
        /// </summary>
        public enum IconSize : uint
        {
            Large = 0,
            Small = 1
        }

        /// <summary>
        /// Sequential layout mirrors the native structure, and the two strings are marshalled as
        /// inline character buffers of 260 and 80, so Marshal.SizeOf(shfi) gives the byte count
        /// that SHGetFileInfo expects in cbSizeFileInfo.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SHFILEINFO
        {
            public IntPtr hIcon;
            public IntPtr iIcon;
            public uint dwAttributes;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        };

        private const uint SHGFI_ICON = 0x000000100;     // Retrieve icon information
        private const uint SHGFI_USEFILEATTRIBUTES = 0x000000010;     // Only use the file specified by pszPath to get the icon. (No HDD access required)
        private const uint SHGFI_TYPENAME = 0x000000400;     // Retrieve type name of a Windows Shell object.
        /// <summary>
        /// Passed as dwFileAttributes together with SHGFI_USEFILEATTRIBUTES, so the shell treats
        /// the name as an ordinary file of that type.
        /// </summary>
        private const uint FILE_ATTRIBUTE_NORMAL = 0x00000080;

        [DllImport("shell32.dll")]
        private static extern IntPtr SHGetFileInfo(
        string pszPath, uint dwFileAttributes,
        ref SHFILEINFO psfi, uint cbSizeFileInfo,
        uint uFlags);


        /// <summary>
        /// Created lazily by IconHandles; holds boxed IntPtr values that OnDispose destroys.
        /// </summary>
        ArrayList _iconHandles = null;

        /// <summary>
        /// Creates the list with an initial capacity of 256 on first read, so neither callers nor
        /// OnDispose ever see null.
        /// </summary>
        public ArrayList IconHandles
        {
            get
            {
                if (_iconHandles == null)
                    _iconHandles = new ArrayList(256);
                return _iconHandles;
            }
        }

        /// <summary>
        /// Without SHGFI_USEFILEATTRIBUTES and with zero attributes, the shell looks at the given
        /// path itself; the return value of SHGetFileInfo is not checked.
        /// </summary>
        public static string GetFileType(string fileName)
        {
            SHFILEINFO shfi = new SHFILEINFO();
            SHGetFileInfo(fileName, 0, ref shfi,
                (uint)Marshal.SizeOf(shfi), SHFileInfoHelper.SHGFI_TYPENAME);
            return shfi.szTypeName;
        }

        /// <summary>
        /// Extracts the icon at position index from a file that contains icon resources and
        /// converts it to a Bitmap; an index at or past the icon count, or any exception, gives
        /// null.
        /// </summary>
        public static Image ImageFromFileIcon(string file, SHFileInfoHelper.IconSize iconSize, int index)
        {
            try
            {
                StringBuilder sb = new StringBuilder(file);

                // Get icon based on file title
                int nIcons = SHFileInfoHelper.ExtractIconEx(sb, -1, null, null, 0);
                // ExtractIconEx with index -1 and no output arrays returns the number of icons in
                // the file, so a file with none gives 0 and every index is rejected.
                if (index >= nIcons) return null;

                IntPtr[] icons = new IntPtr[1];

                // Small fills only the small-icon array and Large fills only the large one; one
                // slot is requested, so icons[0] is the only handle.
                if (iconSize == IconSize.Small)
                    SHFileInfoHelper.ExtractIconEx(sb, index, null, icons, 1);
                else
                    SHFileInfoHelper.ExtractIconEx(sb, index, icons, null, 1);

                Icon icon = Icon.FromHandle(icons[0]);

                if (icon != null)
                    return icon.ToBitmap();

                return null;
            }
            catch
            {
                return null;
            }

        }

        /// <summary>
        /// A missing leading dot is added, so "txt" and ".txt" give the same lookup, and
        /// SHGFI_USEFILEATTRIBUTES means no file with that extension needs to exist.
        /// </summary>
        public static Image ImageFromFileExtension(string extension, SHFileInfoHelper.IconSize iconSize)
        {
            try
            {
                if (!extension.StartsWith("."))
                    extension = "." + extension;

                // Get icon based on file extension type, using file attributes
                // to avoid disk access attempt
                SHFILEINFO shfi = new SHFILEINFO();

                uint fileAttrs = SHFileInfoHelper.FILE_ATTRIBUTE_NORMAL;
                // Worked value: Small gives 0x100 | 0x10 | 1 = 0x111, and Large gives 0x110.
                uint flags = SHFileInfoHelper.SHGFI_ICON | SHFileInfoHelper.SHGFI_USEFILEATTRIBUTES |
                             (uint)iconSize;

                SHGetFileInfo(
                             extension,
                             fileAttrs,
                             ref shfi,
                             (uint)Marshal.SizeOf(shfi),
                             flags);

                // The clone is taken before DestroyIcon releases the shell's handle, so the bitmap
                // is produced from the clone and not from the released handle.
                Icon icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone();
                DestroyIcon(shfi.hIcon);

                if (icon != null)
                    return icon.ToBitmap();

                return null;
            }
            catch
            {
                return null;
            }

        }

        /// <summary>
        /// Uses the same lookup as ImageFromFileExtension, but the path is passed unchanged and
        /// dwFileAttributes is 0.
        /// </summary>
        public static Image ImageFromPath(string path, SHFileInfoHelper.IconSize iconSize)
        {
            try
            {
                // Get icon based on file extension type, using file attributes
                // to avoid disk access attempt
                SHFILEINFO shfi = new SHFILEINFO();

                SHGetFileInfo(path, 0,
                             ref shfi,
                             (uint)Marshal.SizeOf(shfi),
                             SHFileInfoHelper.SHGFI_ICON |
                             SHFileInfoHelper.SHGFI_USEFILEATTRIBUTES |
                             (uint)iconSize);

                Icon icon = (Icon)Icon.FromHandle(shfi.hIcon).Clone();
                DestroyIcon(shfi.hIcon);

                if (icon != null)
                    return icon.ToBitmap();

                return null;
            }
            catch
            {
                return null;
            }

        }

        /// <summary>
        /// Always extracts the first icon (index 0) from the file.
        /// </summary>
        public static Icon IconFromFile(string fileName,
             SHFileInfoHelper.IconSize iconSize, out IntPtr handle)
        {
            return IconFromFile(fileName, iconSize, 0, out handle);
        }

        /// <summary>
        /// Does the same extraction as ImageFromFileIcon, but returns the Icon that wraps the
        /// extracted handle without converting or destroying it. handle carries that raw value, or
        /// IntPtr.Zero after an exception or an out-of-range index.
        /// </summary>
        private static Icon IconFromFile(string file, SHFileInfoHelper.IconSize iconSize, int index,
             out IntPtr handle)
        {
            handle = IntPtr.Zero;
            try
            {
                StringBuilder sb = new StringBuilder(file);

                int nIcons = SHFileInfoHelper.ExtractIconEx(sb, -1, null, null, 0);
                if (index >= nIcons) return null;

                IntPtr[] icons = new IntPtr[1];

                if (iconSize == SHFileInfoHelper.IconSize.Small)
                    SHFileInfoHelper.ExtractIconEx(sb, index, null, icons, 1);
                else
                    SHFileInfoHelper.ExtractIconEx(sb, index, icons, null, 1);

                handle = icons[0];
                return Icon.FromHandle(icons[0]);
            }
            catch
            {
                handle = IntPtr.Zero;
                return null;
            }
        }

        /// <summary>
        /// Unlike ImageFromFileExtension, this method neither clones nor destroys the shell's icon
        /// handle; the handle is returned both wrapped in the Icon and raw in handle.
        /// </summary>
        public static Icon IconFromFileExtension(string fileExtension, SHFileInfoHelper.IconSize iconSize, out IntPtr handle)
        {
            handle = IntPtr.Zero;
            try
            {
                if (!fileExtension.StartsWith("."))
                    fileExtension = "." + fileExtension;

                // Get icon based on file extension type, using file attributes
                // to avoid disk access attempt
                SHFILEINFO shfi = new SHFILEINFO();

                SHGetFileInfo(fileExtension,
                     0,
                     ref shfi,
                     (uint)Marshal.SizeOf(shfi),
                 SHFileInfoHelper.SHGFI_ICON |
                     SHFileInfoHelper.SHGFI_USEFILEATTRIBUTES |
                     (uint)iconSize);

                handle = shfi.hIcon;
                return Icon.FromHandle(shfi.hIcon);
            }
            catch
            {
                handle = IntPtr.Zero;
                return null;
            }
        }


        [System.Runtime.InteropServices.DllImport("shell32.dll", CharSet = System.Runtime.InteropServices.CharSet.Auto)]
        private static extern int ExtractIconEx(System.Text.StringBuilder lpszFile, int nIconIndex, IntPtr[] phIconLarge, IntPtr[] phIconSmall, int nIcons);

        /// <summary>
        /// Releases a native icon handle; called after cloning and by OnDispose.
        /// </summary>
        [DllImport("user32.dll")]
        private static extern bool DestroyIcon(IntPtr hIcon);

        /// <summary>
        /// Draws img into a size-by-size bitmap and turns that bitmap into an icon. With
        /// keepAspectRatio, the longer side fills size and the other side is centred. A 200x100
        /// image at size 32 gives r = 2, w = 32, h = 16, x = 0, y = 8. A 100x200 image gives r =
        /// 0.5, w = 16, h = 32, x = 8, y = 0.
        /// </summary>
        public static Icon IconFromImage(Image img, int size, bool keepAspectRatio)
        {
            Bitmap square = new Bitmap(size, size); // create new bitmap
            Graphics g = Graphics.FromImage(square); // allow drawing to it

            int x, y, w, h; // dimensions for new image

            if (!keepAspectRatio || img.Height == img.Width)
            {
                // just fill the square
                x = y = 0; // set x and y to 0
                w = h = size; // set width and height to size
            }
            else
            {
                // work out the aspect ratio
                float r = (float)img.Width / (float)img.Height;

                // set dimensions accordingly to fit inside size^2 square
                if (r > 1)
                { //  w is bigger, so divide h by r
                    w = size;
                    // The cast truncates: with size 32 and r = 3, h = 10 and y = 11.
                    h = (int)((float)size / r);
                    x = 0; y = (size - h) / 2; // center the image
                }
                else
                { // h is bigger, so multiply w by r
                    w = (int)((float)size * r);
                    h = size;
                    y = 0; x = (size - w) / 2; // center the image
                }
            }

            // make the image shrink nicely by using HighQualityBicubic mode
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
            g.DrawImage(img, x, y, w, h); // draw image with specified dimensions
            g.Flush(); // make sure all drawing ops are committed
            // GetHicon creates a new native handle, and the returned Icon wraps it.
            return Icon.FromHandle(square.GetHicon()); // get icon pointer
        }

        /// <summary>
        /// Calls DestroyIcon on every handle stored in IconHandles; the list is not cleared, so a
        /// second call passes the same handles again.
        /// </summary>
        public void OnDispose()
        {
            ArrayList list = IconHandles;
            for (int i = 0; i < list.Count; i++)
            {
                IntPtr handle = (IntPtr)list[i];
                DestroyIcon(handle);
            }
        }
    }
}
