// Selvolio.beA.Export (stand-in for the beA client library, see the project file): one recipient of a message.
namespace Selvolio.beA.Export
{
    /// <summary>A recipient of a beA/EGVP message: address, display name, mail address and SAFE id.</summary>
    public class Empfaenger
    {
        public int Adressnummer { get; set; }

        public string Anzeigename { get; set; }

        public string EMail { get; set; }

        public string BEAID { get; set; }

        /// <summary>The subject line of the party, passed as anrede.</summary>
        public string Betreff { get; set; }

        public string Beteiligtenart { get; set; }

        public bool IsSelected { get; set; }

        /// <summary>False where the id cannot be used for the message (e.g. a court that is not the chosen one).</summary>
        public bool ValidID { get; set; }

        /// <summary>An electronic acknowledgement of receipt (eEB) is requested.</summary>
        public bool EEB { get; set; }

        /// <summary>Key of Global.PriorityList; empty for none.</summary>
        public string Prioritaet { get; set; }

        public bool Vertraulich { get; set; }

        public string Bemerkung { get; set; }

        /// <summary>Id of the e-file folder the sent message is filed in.</summary>
        public string Ordner { get; set; }

        /// <summary>Code of the document code system (DKS) the sent message is filed under.</summary>
        public string DksKuerzel { get; set; }

        public Empfaenger(int adressennummer, string empfaengerkurzel, string mail, string id, string anrede, string beteiligtenart, bool isSelected, bool validID, string dksKuerzel = "")
        {
            DksKuerzel = dksKuerzel;
            Adressnummer = adressennummer;
            Anzeigename = empfaengerkurzel;
            EMail = mail;
            BEAID = id;
            Betreff = anrede;
            Beteiligtenart = beteiligtenart;
            IsSelected = isSelected;
            ValidID = validID;
        }

        public override string ToString()
        {
            return Anzeigename;
        }
    }
}
