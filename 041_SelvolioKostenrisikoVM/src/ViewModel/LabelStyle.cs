namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    /// <summary>
    /// Which label texts a view model shows: none, the long or short fee labels (AnwaltskostenViewModel),
    /// or those of a claim or an appeal instance (InstanzViewModel).
    /// </summary>
    public enum LabelStyle
    {
        None,
        Long,
        Short,
        Klage,
        Berufung
    }
}
