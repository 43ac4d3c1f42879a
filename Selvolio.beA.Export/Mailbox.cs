// Selvolio.beA.Export (stand-in for the beA client and the E-Brief mailbox, see the project file): the mailbox folders
// on this machine that messages are handed over into.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Selvolio.beA.Export
{
    /// <summary>
    /// Writes one message as a folder of its own under Root\&lt;mailbox&gt;: message.xml (the header fields and the
    /// list of attachments) and a copy of every attachment.
    /// </summary>
    public static class Mailbox
    {
        /// <summary>Where the mailbox folders lie; by default a folder in the temp directory.</summary>
        public static string Root { get; set; } = Path.Combine(Path.GetTempPath(), "Selvolio.beA.Export");

        /// <summary>Hands the message over; returns the message folder. Throws if an attachment is missing.</summary>
        public static string Deliver(string mailbox, IEnumerable<KeyValuePair<string, string>> fields, IList<Anlage> anlagen, bool deleteAttachments)
        {
            foreach (Anlage anlage in anlagen)
            {
                if (!File.Exists(anlage.Dateipfad))
                    throw new FileNotFoundException("Anlage nicht gefunden", anlage.Dateipfad);
            }
            string folder = Path.Combine(Root, mailbox, DateTime.Now.ToString("yyyyMMdd-HHmmss-fff") + "-" + Guid.NewGuid().ToString("N").Substring(0, 8));
            Directory.CreateDirectory(folder);
            XElement message = new XElement("Nachricht", new XAttribute("Postfach", mailbox),
                fields.Select(f => new XElement(f.Key, f.Value ?? string.Empty)));
            int number = 0;
            foreach (Anlage anlage in anlagen)
            {
                number++;
                string name = number.ToString("00") + "_" + Path.GetFileName(anlage.Dateipfad);
                File.Copy(anlage.Dateipfad, Path.Combine(folder, name));
                message.Add(new XElement("Anlage", new XAttribute("Typ", anlage.Typ), new XAttribute("Datei", name), anlage.Bemerkung ?? string.Empty));
            }
            new XDocument(message).Save(Path.Combine(folder, "message.xml"));
            if (deleteAttachments)
            {
                foreach (Anlage anlage in anlagen)
                    File.Delete(anlage.Dateipfad);
            }
            return folder;
        }
    }
}
