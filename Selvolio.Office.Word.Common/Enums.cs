namespace Selvolio.Office.Word.Common
{
    /// <summary>The kind of a message window: its icon and buttons.</summary>
    public enum DialogType
    {
        Info,
        Information,
        Warning,
        Question,
        Error,
        Ok,
        ConfirmationMessage
    }

    /// <summary>The dialog a request of the word-processor add-in asks for.</summary>
    public enum DialogName
    {
        None,
        AnschreibenBk,
        FaxKopf,
        FaxInhalt,
        Berater
    }
}
