/*
 * Mask for the Rubrik selection list, using help keyword 7005.
 */
namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    class SpecialCaseMaskRubrik : SpecialCaseMaskBase
    {
        public SpecialCaseMaskRubrik(int maskId) : base(maskId)
        {
            this.HelpKeyword = "7005";
        }
    }
}
