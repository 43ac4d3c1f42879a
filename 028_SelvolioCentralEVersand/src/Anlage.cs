/*
 * Describes one file to send: its path, an optional display name, a remark, and whether it is a
 * Schriftsatz or an Anlage.
 */
using Infragistics.Windows.DataPresenter.Events;

namespace Selvolio.Central.EVersand
{
    public class Anlage
    {
        public enum AnlagenTyp
        {
            Schriftsatz,
            Anlage
        }

        public string Dateipfad { get; set; }

        public string Bemerkung { get; set; }

        public string Dateiname { get; set; }

        public AnlagenTyp Typ { get; set; }

        /// <summary>
        /// Leaves every property unset: the strings stay null and Typ is Schriftsatz, the enum's
        /// first value.
        /// </summary>
        public Anlage()
        {
        }

        /// <summary>
        /// With this overload, Dateiname stays null.
        /// </summary>
        public Anlage(string dateipfad, string bemerkung, AnlagenTyp typ)
        {
            this.Dateipfad = dateipfad;
            this.Bemerkung = bemerkung;
            this.Typ = typ;
        }

        public Anlage(string dateipfad, string dateiname, string bemerkung, AnlagenTyp typ)
        {
            this.Dateipfad = dateipfad;
            this.Dateiname = dateiname;
            this.Bemerkung = bemerkung;
            this.Typ = typ;
        }
    }
}
