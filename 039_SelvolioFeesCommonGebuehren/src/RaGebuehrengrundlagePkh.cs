/*
 * Lawyer basis with the PKH choice folded in, mapped one-to-one by Converter.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Grundlage + Pkh Kombinationen
    /// </summary>
    public enum RaGebuehrengrundlagePkh
    {
        None,
        Rvg2004,
        Rvg2004Pkh,
        Rvg2013,
        Rvg2013Pkh,
        Rvg2021,
        Rvg2021Pkh
    }
}
