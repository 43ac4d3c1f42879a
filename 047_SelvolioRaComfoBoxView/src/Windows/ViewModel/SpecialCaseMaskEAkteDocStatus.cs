using Selvolio.RaComfoBox.DataProvider.Model;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    /// <summary>
    /// Maske spezifische Loesung, wegen Ausnahmen in einzelnen Masken 
    /// </summary>
    internal class SpecialCaseMaskEAkteDocStatus : SpecialCaseMaskBase
    {
        /// <summary>
        /// Help target for the mask with id 152.
        /// </summary>
        public SpecialCaseMaskEAkteDocStatus(int maskId) : base(maskId)
        {
            HelpKeyword = "7001";
            Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_Dokumentenstatus";
        }
    }
}
