using System.ComponentModel;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Known folders that Environment.SpecialFolder lacks. The Description holds the folder's GUID
    /// (read by Util.GetKnownFolderPath).
    /// </summary>
    public enum KnownFolder
    {
        [Description("374DE290-123F-4565-9164-39C4925E467B")]
        Downloads,
        [Description("56784854-C6CB-462B-8169-88E350ACB882")]
        Contacts,
        [Description("BFB9D5E0-C6A9-404C-B2B2-AE6DB6AF4968")]
        Links,
        [Description("4C5C32FF-BB9D-43B0-B5B4-2D72E54EAAA4")]
        SavedGames
    }
}
