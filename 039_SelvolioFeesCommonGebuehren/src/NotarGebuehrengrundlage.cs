namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Die Grundlage für die Berechnung der Gebühr des Notars.
    /// </summary>
    public enum NotarGebuehrengrundlage
    {
        /// <summary>
        /// Keine Gebühr.
        /// </summary>
        None,

        /// <summary>
        /// Gebührentabelle nach GNotKG 2013
        /// </summary>
        GNotKG2013,

        /// <summary>
        /// Gebührentabelle nach GNotKG 2021
        /// </summary>
        GNotKG2021
    }
}
