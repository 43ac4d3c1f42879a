/*
 * Chooses the mask-specific logic for a selection list by its mask id. Known ids get their own
 * subclass, whose help keyword and help location differ from the base defaults.
 */
namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    /// <summary>
    /// Maske spezifische Loesung, wegen Ausnahmen in einzelnen Masken 
    /// </summary>
    internal static class SpecialCaseFactory
    {
        public static SpecialCaseMaskBase Create(int maskId)
        {
            switch (maskId)
            {
                case 17:
                    return new SpecialCaseMaskRubrik(maskId);
                case 13:
                    return new SpecialCaseMaskSchlagW(maskId);
                case 90:
                    return new SpecialCaseMaskEaBemerk(maskId);
                case 152:
                    return new SpecialCaseMaskEAkteDocStatus(maskId);
                case 119:
                    return new SpecialCaseMaskEFach(maskId);
                // Any other id, including an unknown one, falls back to the base class and its
                // defaults.
                default:
                    return new SpecialCaseMaskBase(maskId);
            }
        }
    }
}
