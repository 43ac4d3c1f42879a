namespace SELVOLIO.Central.UI.EAFileBrowser
{
    /// <summary>
    /// Per-user state of the dialog, stored by RMSerializer ("EAFileBrowserSettings.dat").
    /// </summary>
    public class EAFileBrowserSettings
    {
        public int SplitterDistance { get; set; }
    }
}
