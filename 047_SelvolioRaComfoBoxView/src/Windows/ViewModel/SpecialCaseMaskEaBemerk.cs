using Selvolio.RaComfoBox.DataProvider.Model;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    /// <summary>
    /// Maske spezifische Loesung, wegen Ausnahmen in einzelnen Masken 
    /// </summary>
    internal class SpecialCaseMaskEaBemerk : SpecialCaseMaskBase
    {
        /// <summary>
        /// Help target for the mask with id 90.
        /// </summary>
        public SpecialCaseMaskEaBemerk(int maskId) : base(maskId)
        {
            HelpKeyword = "7002";
            Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_E-Akte_Bemerkung/Betreff";
        }
    }
}
