namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Grundlagen für Fallbearbeitung.
    /// </summary>
    public enum RaGebuehrengrundlage
    {
        /// <summary>
        /// Default value. It maps to Gebuehrenart.None, which GetTable rejects.
        /// </summary>
        None,
        Rvg2004,
        Rvg2013,
        Rvg2021
    }
}
