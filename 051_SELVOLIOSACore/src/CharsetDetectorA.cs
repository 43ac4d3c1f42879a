using System.IO;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Liefert den Namen des Zeichensatzes für die angegebenen binären Daten.
    /// Benutzt die Bibliothek Chardetsharp.
    /// </summary>
    public class CharsetDetectorA
    {
        /// <summary>
        /// Statisches Klassenobjekt, welche das Auslesen steuert.
        /// </summary>
        private static SELVOLIO.SA.Core.InternalCharsetDetectorA.ICharsetDetector _detector;

        /// <summary>
        /// Statischer Konstruktor für CharsetDetectorA.
        /// </summary>
        static CharsetDetectorA()
        {
            // One detector is shared by all calls and is not locked, so calls must not overlap.
            _detector = new SELVOLIO.SA.Core.InternalCharsetDetectorA.CSDetector();
        }

        /// <summary>
        /// Ermittelt den Zeichensatz einer Datei.
        /// </summary>
        /// <param name="file">Dateiname</param>
        /// <returns>Name des Zeichensatzes oder Leerstring.</returns>
        public static string FromFile(string file)
        {
            string retval = "";
            if (File.Exists(file))
            {
                // This constructor opens the file with FileShare.Read, so a file another process
                // holds open for writing cannot be read.
                using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read))
                {
                    retval = CharsetDetectorA.FromStream(fs);
                }
            }
            return retval;
        }

        /// <summary>
        /// Ermittelt den Zeichensatz eines Streams.
        /// </summary>
        /// <param name="stream">Stream-Objekt</param>
        /// <returns>Name des Zeichensatzes oder Leerstring.</returns>
        public static string FromStream(System.IO.Stream stream)
        {
            string retval = "";
            if (stream != null)
            {
                try
                {
                    _detector.Feed(stream);
                    _detector.DataEnd();
                    // A null charset becomes "".
                    retval = _detector.Charset ?? "";
                }
                finally
                {
                    // Reset runs even after an exception, so the next call starts from a clean
                    // detector.
                    _detector.Reset();
                }

            }
            return retval;
        }
    }
}
