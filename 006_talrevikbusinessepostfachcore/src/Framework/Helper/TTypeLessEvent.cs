namespace talrevik.business.epostfach.core.Framework.Helper
{
    /// <summary>
    /// Generic event signature with an object sender, used for IEFDocument's
    /// implementation-specific event.
    /// </summary>
    public delegate void TTypeLessEvent (object sender, TTypeLessEventArgs args);

}
