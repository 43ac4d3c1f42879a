using Selvolio.RaComfoBox.DataProvider.Model;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    /// <summary>
    /// Maske spezifische Loesung, wegen Ausnahmen in einzelnen Masken 
    /// </summary>
    internal class SpecialCaseMaskRubrik : SpecialCaseMaskBase
    {
        /// <summary>
        /// Help target for the mask with id 17.
        /// </summary>
        public SpecialCaseMaskRubrik(int maskId) : base(maskId)
        {
            HelpKeyword = "7003";
            Helpfile = "https://help.example/wiki2/index.php/Auswahlliste_bearbeiten:_Rubrik";
        }
    }
}
