using SELVOLIO.SA.Core.InternalCharsetDetectorB;
using System;
using System.Text;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Erkennt die Kodierung einer Datei, eines Streams oder Bytes.
    /// Stellt Methoden mit überladenen Parametern für Buffer, Filenamen, FileInfo, und Stream bereit.
    /// Liefert den Namen der erkannten Kodierung.
    /// Verwendet eine Portierung der Mozilla-Bibliothek für Kodierungserkennung auf die Microsoft .Net-Plattform.
    /// 
    /// Projektseite
    /// http://www.codeproject.com/Articles/17815/C-Character-Encoding-Detector
    /// </summary>
    public class EncodingDetector
    {
        /// <summary>
        /// Holds the result of the most recent call of any overload. GetLastDetectionLog reads it,
        /// and it is shared by all threads.
        /// </summary>
        private static DetectionResult _lastDetectionResult;

        public static string FromFile(string file)
        {
            // Every overload returns the encoding's web name, or "" when nothing was detected.
            return SetLastResult(CharsetDetector.DetectFromFile(file));
        }

        public static string FromFile(System.IO.FileInfo fileInfo)
        {
            return SetLastResult(CharsetDetector.DetectFromFile(fileInfo));
        }

        public static string FromBytes(byte[] bytes)
        {
            return SetLastResult(CharsetDetector.DetectFromBytes(bytes));
        }

        public static string FromBytes(byte[] bytes, int offset, int len)
        {
            return SetLastResult(CharsetDetector.DetectFromBytes(bytes, offset, len));
        }

        public static string FromStream(System.IO.Stream stream)
        {
            return SetLastResult(CharsetDetector.DetectFromStream(stream));
        }

        public static string FromStream(System.IO.Stream stream, long maxBytesToRead)
        {
            return SetLastResult(CharsetDetector.DetectFromStream(stream, maxBytesToRead));
        }

        /// <summary>
        /// Anhand des ermittlten Namens wird ein Encoding ermittelt, kann als Basis für ein Decoding verwendet werden.
        /// </summary>
        /// <param name="name">Name wie im Web verwendet ("UTF8")</param>
        /// <returns>Encoding oder null bei leerem Namen.</returns>
        public static System.Text.Encoding GetEncoding(string name) 
        {
            System.Text.Encoding retval = null;
            if (string.IsNullOrEmpty(name) == false)
            {
                // Encoding.GetEncoding throws ArgumentException for an unknown name.
                retval = System.Text.Encoding.GetEncoding(name);
            }
            return retval;
        }

        /// <summary>
        /// Liefert die Protokollinformationen der letzten Erkennung.
        /// </summary>
        public static string GetLastDetectionLog()
        {
            string retval = "";
            DetectionDetail detectionDetail = (_lastDetectionResult != null ? _lastDetectionResult.Detected : null);
            if (detectionDetail != null)
            {
                // "<no time>" appears when the detector recorded no duration.
                retval = "Found encoding name: '" + detectionDetail.EncodingName + "' in " + (detectionDetail.Time.HasValue ? detectionDetail.Time.ToString() : "<no time>") + "\r\n" +
                    string.Format("Confidence: {0}\r\n", detectionDetail.Confidence) +
                    "Log:\r\n\r\n" + detectionDetail.StatusLog;
            }
            return retval;
        }

        private static string SetLastResult(DetectionResult detectionResult)
        {
            string retval = "";
            DetectionDetail detectionDetail = (detectionResult != null ? detectionResult.Detected : null);
            // Stored even when null, so a failed detection also clears the previous log.
            _lastDetectionResult = detectionResult;
            if (detectionDetail != null)
            {
                // Prefers the .NET web name, e.g. "utf-8". Falls back to the detector's own name
                // when no Encoding object was attached.
                retval = (detectionDetail.Encoding == null ? detectionDetail.EncodingName ?? "" : detectionDetail.Encoding.WebName);
            }
            return retval;
        }
    }
}
