// Stand-in for lizenz of the suite's licensing module (selvolio.business.lizenzierung), which is none of the 55
// parts: a lizenz is made for one task of the licensing program (the remote support, a new chiffre). That program
// and its licence server are not here, so the task is kept and nothing is started or granted.
namespace selvolio.business.lizenzierung
{
    public class lizenz
    {
        public enum eWasStarten
        {
            selvoliosupport,
            Chiffreaendern
        }

        public lizenz(eWasStarten wasStarten)
        {
            WasStarten = wasStarten;
        }

        public eWasStarten WasStarten { get; }
    }
}
