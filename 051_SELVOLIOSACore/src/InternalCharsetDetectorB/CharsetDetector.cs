// Hands on to the UTF.Unknown package (NuGet), whose API this namespace's callers use.
global using DetectionResult = UtfUnknown.DetectionResult;
global using DetectionDetail = UtfUnknown.DetectionDetail;
using System.IO;

namespace SELVOLIO.SA.Core.InternalCharsetDetectorB
{
    /// <summary>
    /// Erkennt die Kodierung von Dateien, Bytes und Streams (UtfUnknown.CharsetDetector).
    /// </summary>
    public static class CharsetDetector
    {
        public static DetectionResult DetectFromFile(string file) { return UtfUnknown.CharsetDetector.DetectFromFile(file); }

        public static DetectionResult DetectFromFile(FileInfo file) { return UtfUnknown.CharsetDetector.DetectFromFile(file); }

        public static DetectionResult DetectFromBytes(byte[] bytes) { return UtfUnknown.CharsetDetector.DetectFromBytes(bytes); }

        public static DetectionResult DetectFromBytes(byte[] bytes, int offset, int len) { return UtfUnknown.CharsetDetector.DetectFromBytes(bytes, offset, len); }

        public static DetectionResult DetectFromStream(Stream stream) { return UtfUnknown.CharsetDetector.DetectFromStream(stream); }

        public static DetectionResult DetectFromStream(Stream stream, long maxBytesToRead) { return UtfUnknown.CharsetDetector.DetectFromStream(stream, maxBytesToRead); }
    }
}
