namespace Selvolio.Office.Controls.ViewModels
{
    /// <summary>
    /// Repräsentiert einen Platzhalter in NextOffice.
    /// </summary>
    public class Platzhalter
    {
        /// <summary>
        /// Plain backing fields without change notification, so a bound view does not see a later
        /// change to Name or Gruppe.
        /// </summary>
        private string name;
        private string gruppe;

        /// <summary>
        /// Name des Platzhalters.
        /// </summary>
        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        /// <summary>
        /// Gruppe des Platzhalters.
        /// </summary>
        public string Gruppe
        {
            get { return gruppe; }
            set { gruppe = value; }
        }
        /// <summary>
        /// Maps a group number to its display label, with 0 for general case data and 1 to 6 for
        /// the party roles. Any other number, including negative ones, yields "unbekannt", so
        /// callers never get null back.
        /// </summary>
        public static string GetGroupName(int groupNumber)
        {
            switch (groupNumber)
            {
                case 0:
                    return "Allgemeine Aktendaten";
                case 1:
                    return "Auftraggeber/1. Beteiligter";
                case 2:
                    return "Bevollmächtigter (Adressnummer 1)";
                case 3:
                    return "Gegner/3. Beteiligter";
                case 4:
                    return "Bevollmächtigter/Gegner2/2. Beteiligter";
                case 5:
                    return "Streitverkündeter";
                case 6:
                    return "Streitverkündeter Bevollmächtigter";
                default:
                    return "unbekannt";
            }
        }
        /// <summary>
        /// Konstruktor für die Klasse Platzhalter.
        /// </summary>
        /// <param name="name">Der Name des Platzhalters.</param>
        /// <param name="gruppe">Die Gruppe des Platzhalters.</param>
        public Platzhalter(string name, string gruppe)
        {
            // Both values are stored as given, and null is neither rejected nor replaced.
            this.name = name;
            this.gruppe = gruppe;
        }
    }
}
