/*
 * Court-cost basis, mapped by Converter onto the Gkg kinds of Gebuehrenart.
 */
namespace Selvolio.Fees.Common.Gebuehren
{
    public enum Gerichtskostengrundlage
    {
        None,
        Gkg2004,
        Gkg2013,
        Gkg2021
    }
}
