
/*
 * Lists the legal areas a case can belong to.
 */
namespace Selvolio.Kostenrisiko.Data
{
    public enum Rechtsform
    {
        /// <summary>
        /// Zero, so an unset Rechtsform field reads as None.
        /// </summary>
        None = 0,
        Zivilrecht = 1,
        Arbeitsrecht = 2,
        Familienrecht = 3
    }
}
