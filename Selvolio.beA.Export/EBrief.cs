// Selvolio.beA.Export (stand-in for the E-Brief mailbox, see the project file): an e-letter, handed over into a mailbox
// folder (Mailbox.Root\POSTAUSGANG or \SIGNATURORDNER).
using System;
using System.Collections.Generic;

namespace Selvolio.beA.Export
{
    /// <summary>An e-letter (also the carrier of EGVP signature files) for the E-Brief mailbox.</summary>
    public class EBrief
    {
        public enum MailboxType
        {
            POSTAUSGANG,
            SIGNATURORDNER
        }

        public string Aktennummer { get; set; }
        public int Adressnummer { get; set; }
        public string Sender { get; set; }
        public string Recipient { get; set; }
        public string Subject { get; set; }
        public string HTMLBody { get; set; }
        public string GKz { get; set; }
        public string ID_beA { get; set; }
        public string Subfolder { get; set; }
        public string ToReference { get; set; }
        public bool Encrypted { get; set; }
        /// <summary>Standard encryption: the sender's and the recipient's mail address.</summary>
        public string Part1 { get; set; }
        public string Part2 { get; set; }
        public string Password { get; set; }
        /// <summary>The attachment files are deleted once handed over.</summary>
        public bool DeleteAttachments { get; set; }
        public List<Anlage> DocumentList { get; } = new List<Anlage>();

        /// <summary>Hands the letter over into the mailbox; false with the reason in error when that fails.</summary>
        public bool SendToMailbox(MailboxType mailbox, out string error)
        {
            error = string.Empty;
            try
            {
                Mailbox.Deliver(string.IsNullOrEmpty(Subfolder) ? mailbox.ToString() : System.IO.Path.Combine(mailbox.ToString(), Subfolder), new Dictionary<string, string>
                {
                    { "Aktennummer", Aktennummer },
                    { "Adressnummer", Adressnummer.ToString() },
                    { "Absender", Sender },
                    { "Empfaenger", Recipient },
                    { "Betreff", Subject },
                    { "GKz", GKz },
                    { "ID_beA", ID_beA },
                    { "Aktenzeichen", ToReference },
                    { "Verschluesselt", Encrypted.ToString() },
                    { "Part1", Part1 },
                    { "Part2", Part2 },
                    { "Passwortschutz", (!string.IsNullOrEmpty(Password)).ToString() },
                    { "HTMLBody", HTMLBody }
                }, DocumentList, DeleteAttachments);
                return true;
            }
            catch (Exception ex)
            {
                error = ex.Message;
                return false;
            }
        }
    }
}
