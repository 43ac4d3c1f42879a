// Selvolio.beA.Export (stand-in for the beA client, see the project file): a beA message, handed over into the beA
// outbox folder (Mailbox.Root\beA) instead of the beA server.
using System.Collections.Generic;

namespace Selvolio.beA.Export
{
    /// <summary>A message to the special electronic lawyers' mailbox (beA).</summary>
    public class Message
    {
        /// <summary>The folder of the last message handed over.</summary>
        public string LastFolder { get; private set; }

        public void Send(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Anlage> beaAnlagenliste, string betreff = "", string body = "", bool forceAttachmentSignature = false)
        {
            LastFolder = Mailbox.Deliver("beA", new Dictionary<string, string>
            {
                { "Aktennummer", aktennummer },
                { "Aktenbezeichnung", aktenbezeichnung },
                { "Absender", beaAbsender.BEAID },
                { "Empfaenger", beaEmpfaenger.BEAID },
                { "EEB", beaEmpfaenger.EEB.ToString() },
                { "Prioritaet", beaEmpfaenger.Prioritaet },
                { "Vertraulich", beaEmpfaenger.Vertraulich.ToString() },
                { "Bemerkung", beaEmpfaenger.Bemerkung },
                { "Ordner", beaEmpfaenger.Ordner },
                { "DKS", beaEmpfaenger.DksKuerzel },
                { "Betreff", string.IsNullOrEmpty(betreff) ? beaEmpfaenger.Betreff : betreff },
                { "Nachricht", body },
                { "AnlagenSignieren", forceAttachmentSignature.ToString() }
            }, beaAnlagenliste, false);
        }
    }
}
