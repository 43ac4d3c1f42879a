/*
 * Returns an encoding web name for a file: a few extensions get a fixed code page depending on the
 * folder type, and everything else goes to EncodingDetector.FromFile.
 */
using SELVOLIO.SA.Core;
using System.Text;

namespace SELVOLIO.Central
{
    public class RMEncodingDetector
    {
        public static string FromFile(string file, RMEncodingDetectorFileType fileType)
        {
            string result = "";
            string fileExt = Util.ExtractExtension(file);
            switch (fileType)
            {
                case RMEncodingDetectorFileType.FromFolder_STANDARD:
                    // Standard folders: .rtf and .txt are read as code page 850, and other
                    // extensions fall through to detection.
                    switch (fileExt.ToLower()) // ".rtf", ".txt", ".msk", ".dat", ".mas", ".bmp"
                    {
                        case ".rtf":
                        case ".txt":
                            result = Encoding.GetEncoding(850).WebName;
                            break;
                    }
                    break;
                case RMEncodingDetectorFileType.FromFolder_MAS:
                    switch (fileExt.ToLower()) // ".rtf", ".txt", ".msk", ".dat", ".mas", ".bmp"
                    {
                        case ".msk":
                            result = Encoding.GetEncoding(1252).WebName;
                            break;
                        case ".dat":
                            // Encoding.Default depends on the runtime and system settings.
                            result = Encoding.Default.WebName;
                            break;
                    }
                    break;
            }
            // Also reached for any fileType other than the two cases above, not only for unmatched
            // extensions.
            if(string.IsNullOrEmpty(result))
            {
                result = EncodingDetector.FromFile(file);
            }
            return result;
        }
    }
}
