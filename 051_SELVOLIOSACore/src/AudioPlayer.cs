using System;
using System.Media;
using System.IO;
using System.Reflection;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Einfacher Wrapper mit dem .wav-Dateien abgespielt werden können. Quelle für Dateien kann sowohl ein Dateipfad als auch ein Stream sein.
    /// </summary>
    class AudioPlayer
    {
        /// <summary>
        /// Spielt die WAV-Datei ab welche hinter dem Stream liegt.
        /// </summary>
        public static void PlayWAV(Stream stream)
        {
            // Play returns without waiting for the sound to finish, so the stream has to stay
            // readable after this call.
            if (stream == null) throw new ArgumentNullException("stream");
            SoundPlayer player = new SoundPlayer(stream);
            player.Play();
        }

        /// <summary>
        /// Spielt die angegebene WAV-Datei.
        /// </summary>
        /// <param name="file">Der Pfad zur .wav-Datei</param>
        public static void PlayWAV(string file)
        {
            // A missing file throws FileNotFoundException with the path as its message, before any
            // player is created.
            if (File.Exists(file) == false)
                throw new FileNotFoundException(file);
            SoundPlayer player = new SoundPlayer(file);
            player.Play();
        }

        /// <summary>
        /// Spielt die ResourceDatei - welche in der Assembly liegt ab.
        /// Quelle: http://www.windowsfordevices.com/articles/AA000401.html
        /// </summary>
        /// <param name="resourceName">Voll qualifizierter Name der WAV-Ressource mit Wav Extension</param>
        public static void PlayWAVFromResource(string resourceName)
        {
            Stream stream = GetResourceStream(resourceName);
            // An unknown resource name plays nothing and throws nothing.
            if (stream != null)
            {
                SoundPlayer player = new SoundPlayer(stream);
                player.Play();
            }
        }

        /// <summary>
        /// Liefert einen Stream, der den Inhalt einer RessourcenDatei aus der Assembly abbildet.
        /// Quelle: http://www.windowsfordevices.com/articles/AA000401.html
        /// </summary>
        /// <param name="resourceName">Voll qualifizierter Name der WAV-Ressource mit Wav Extension</param>
        public static Stream GetResourceStream(string resourceName)
        {
            Stream stream = null;
            try
            {
                // GetExecutingAssembly is this library's assembly, not the application's, so only
                // resources embedded here are found.
                Assembly assembly = Assembly.GetExecutingAssembly();
                string[] names = assembly.GetManifestResourceNames();
                for (int i = 0; i < names.Length; i++)
                {
                    if (names[i].Equals(resourceName,StringComparison.OrdinalIgnoreCase))
                    {
                        // The caller owns the returned stream and must dispose it. Null is
                        // returned when no name matches.
                        stream = assembly.GetManifestResourceStream(resourceName);
                    }
                }
            }
            catch (Exception exception)
            {
                // Any failure is rethrown with the resource name added and the original exception
                // as inner exception.
                throw new Exception("Fehler beim Laden einer Resource ("+resourceName+"): " + exception.Message, exception);
            }
            return stream;
        }
    }
}
