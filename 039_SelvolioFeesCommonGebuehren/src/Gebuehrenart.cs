namespace Selvolio.Fees.Common.Gebuehren
{
    /// <summary>
    /// Gebuehrenarten, die für die Berechnung der Gebühr benutzt werden können.
    /// </summary>

    public enum Gebuehrenart
    {
        /// <summary>
        /// Default value of the enum. It stands for an unset fee type and is rejected when a table
        /// is looked up.
        /// </summary>
        None,
        
        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2004.
        /// </summary>
        Rvg2004,

        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2004 mit Prozesskostenhilfe.
        /// </summary>
        Rvg2004Pkh,

        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2013.
        /// </summary>
        Rvg2013,

        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2013 Prozesskostenhilfe.
        /// </summary>
        Rvg2013Pkh,

        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2021.
        /// </summary>
        Rvg2021,

        /// <summary>
        /// Rechtsanwaltsvergütungsgesetz 2021 Prozesskostenhilfe.
        /// </summary>
        Rvg2021Pkh,

        /// <summary>
        /// Gerichtskostengesetz 2004.
        /// </summary>
        Gkg2004,

        /// <summary>
        /// Gerichtskostengesetz 2013.
        /// </summary>
        Gkg2013,

        /// <summary>
        /// Gerichtskostengesetz 2021.
        /// </summary>
        Gkg2021,

        /// <summary>
        /// Gebührentabelle nach GNotKG 2013.
        /// </summary>
        GNotKG2013,

        /// <summary>
        /// Gebührentabelle nach GNotKG 2021. It is looked up in the same table as GNotKG2013.
        /// </summary>
        GNotKG2021,
    }
}
