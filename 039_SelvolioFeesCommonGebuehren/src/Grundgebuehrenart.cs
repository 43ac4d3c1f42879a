/*
 * Yearless fee families, produced from Gebuehrenart by Converter.AsGrundGebuehrenart.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Grundgebührenarten.
    /// </summary>
    public enum Grundgebuehrenart
    {
        None,
        Rvg,
        RvgPkh,
        GNotKG,
        Gkg,
    }
}
