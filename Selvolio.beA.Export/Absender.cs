// Selvolio.beA.Export (stand-in for the beA client library, see the project file): the sending lawyer.
namespace Selvolio.beA.Export
{
    /// <summary>A user of the office who holds a beA mailbox.</summary>
    public class Absender
    {
        public int Benutzernummer { get; set; }

        public string Kuerzel { get; set; }

        public string Name { get; set; }

        public string EMail { get; set; }

        public string BEAID { get; set; }

        public Absender(int benutzernummer, string kuerzel, string name, string eMail, string beaId)
        {
            Benutzernummer = benutzernummer;
            Kuerzel = kuerzel;
            Name = name;
            EMail = eMail;
            BEAID = beaId;
        }

        /// <summary>The text the sender lists show.</summary>
        public override string ToString()
        {
            return string.IsNullOrEmpty(Kuerzel) ? Name : Kuerzel + " - " + Name;
        }
    }
}
