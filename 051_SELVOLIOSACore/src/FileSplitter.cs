using System.Collections.Generic;
using System.IO;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Zerlegt eine Datei in Teile von höchstens maxPartSize Bytes ("name.ext.001", "name.ext.002", ...)
    /// im Ausgabeverzeichnis. Eine Datei, die die Grenze einhält, wird nicht zerlegt.
    /// </summary>
    public class FileSplitter
    {
        /// <summary>
        /// Liefert die Teile (oder die Datei selbst, wenn sie klein genug ist); null bei fehlender Datei.
        /// </summary>
        /// <param name="overwrite">Vorhandene Teildateien überschreiben</param>
        public static List<string> Split(string file, string outputPath, long maxPartSize, bool overwrite)
        {
            if (string.IsNullOrEmpty(file) || !File.Exists(file)) return null;
            List<string> parts = new List<string>();
            if (Util.GetFileSize(file) <= maxPartSize)
            {
                parts.Add(file);
                return parts;
            }
            if (!Util.CreateDirectory(outputPath)) throw new DirectoryNotFoundException("Create directory failed: " + outputPath);
            byte[] buffer = new byte[81920];
            using (FileStream input = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                while (input.Position < input.Length)
                {
                    string part = string.Format("{0}{1}.{2:000}", Util.AddBS(outputPath), Path.GetFileName(file), parts.Count + 1);
                    using (FileStream output = new FileStream(part, overwrite ? FileMode.Create : FileMode.CreateNew, FileAccess.Write))
                    {
                        long left = maxPartSize;
                        int read;
                        while (left > 0 && (read = input.Read(buffer, 0, (int)System.Math.Min(buffer.Length, left))) > 0)
                        {
                            output.Write(buffer, 0, read);
                            left -= read;
                        }
                    }
                    parts.Add(part);
                }
            }
            return parts;
        }
    }
}
