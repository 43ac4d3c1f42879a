/*
 * Obsolete year-and-PKH pairs; the integer values differ from RaGebuehrengrundlagePkh, which
 * starts with None.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    [System.Obsolete("Bitte RaGebuehrengrundlagePkh verwenden")]
    public enum GebuehrengrundlageWithPkh
    {
        Rvg2004,
        Rvg2004Pkh,
        Rvg2013,
        Rvg2013Pkh,
        Rvg2021,
        Rvg2021Pkh
    }
}
