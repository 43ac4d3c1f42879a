// Selvolio.beA.Export (stand-in for the beA client library, see the project file): one attachment of a message.
namespace Selvolio.beA.Export
{
    /// <summary>A file handed to beA or the E-Brief mailbox, the pleading itself or a further attachment.</summary>
    public class Anlage
    {
        public enum AnlagenTyp
        {
            Schriftsatz,
            Anlage
        }

        public string Dateipfad { get; set; }

        public string Bemerkung { get; set; }

        public AnlagenTyp Typ { get; set; }

        public Anlage(string dateipfad, string bemerkung, AnlagenTyp typ)
        {
            Dateipfad = dateipfad;
            Bemerkung = bemerkung;
            Typ = typ;
        }
    }
}
