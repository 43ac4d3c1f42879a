/*
 * Mask for the SchlagW selection list, using help keyword 7003.
 */
namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    class SpecialCaseMaskSchlagW : SpecialCaseMaskBase
    {
        public SpecialCaseMaskSchlagW(int maskId) : base(maskId)
        {
            this.HelpKeyword = "7003";
        }
    }
}
