/*
 * Marked obsolete in favour of RaGebuehrengrundlage; it has no None member.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    [System.Obsolete("Bitte RaGebuehrengrundlage verwenden")]
    public enum Gebuehrengrundlage
    {
        Rvg2004,
        Rvg2013,
        Rvg2021
    }

}
