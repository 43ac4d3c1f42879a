using Selvolio.RaComfoBox.DataProvider.Model;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    /// <summary>
    /// Maske spezifische Loesung, wegen Ausnahmen in einzelnen Masken 
    /// </summary>
    internal class SpecialCaseMaskSchlagW : SpecialCaseMaskBase
    {
        /// <summary>
        /// Help target for the mask with id 13.
        /// </summary>
        public SpecialCaseMaskSchlagW(int maskId) : base(maskId)
        {
            HelpKeyword = "7004";
            Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_Schlagwort";
        }
    }
}
