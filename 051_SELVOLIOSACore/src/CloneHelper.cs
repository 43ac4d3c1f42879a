using System.IO;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Klasse zum Klonen von beliebigen Objekten
    /// </summary>
    public class CloneHelper
    {
        /// <summary>
        /// Klonen eines Objektes
        /// </summary>
        /// <typeparam name="T">Generischer Datentyp des Objektes</typeparam>
        /// <param name="data">Das Objekt das geklont werden soll</param>
        /// <returns>Klon des Originalobjektes</returns>
        public static T DeepClone<T>(T data)
            where T : class, new()
        {
            T result = data == null ? default(T) : new T();

            if (data != null)
            {
                XmlTextSerializer formatter = new XmlTextSerializer(typeof(T));

                using (MemoryStream stream = new MemoryStream())
                {
                    formatter.Serialize(stream, data);
                    stream.Seek(0, SeekOrigin.Begin);
                    result = formatter.Deserialize(stream) as T;
                }
            }
            return result;
        }
    }
}
