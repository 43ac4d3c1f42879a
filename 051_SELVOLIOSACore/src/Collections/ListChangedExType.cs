namespace SELVOLIO.SA.Core.Collections
{
    /// <summary>
    /// Kind of change reported by BindingListEx.ListChangedEx.
    /// </summary>
    public enum ListChangedExType
    {
        Reset,
        ItemAdded,
        ItemsAdded,
        ItemRemoved,
        ItemReplaced,
        ItemChanged
    }
}
