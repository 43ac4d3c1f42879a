/*
 * Holds one entry as settable properties, all filled in one step by the constructor, plus a Chosen
 * flag kept in a plain backing field.
 */
using Selvolio.VOffice.Interface.Controls;

namespace Selvolio.Office.Controls
{
    internal class Zustellanwalt
    {
        public int Adressnummer { get; set; }
        public string Anzeigename { get; set; }
        public int Beteiligtenindex { get; set; }
        public bool KeinBevollmaechtigter { get; set; }
        public int Id { get; set; }

        #region CHECKBOX

        private bool _chosen;
        /// <summary>
        /// The setter raises no change notification, so bound controls are not told when code
        /// changes it.
        /// </summary>
        public bool Chosen
        {
            get { return _chosen; }
            set { _chosen = value; }
        }

        #endregion

        public Zustellanwalt(int adressnummer, string anzeigename, int beteiligtenindex, bool keinBevollmaechtigter, int id, bool chosen)
        {
            Adressnummer = adressnummer;
            Anzeigename = anzeigename;
            Beteiligtenindex = beteiligtenindex;
            KeinBevollmaechtigter = keinBevollmaechtigter;
            Id = id;
            Chosen = chosen;  
        }
    }
}
