namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// An entry of a dynamic mask.
    /// </summary>
    public interface IDynamicMaskEntry
    {
        /// <summary>
        /// The row index the entry initially had.
        /// </summary>
        int? InitialRowIndex { get; }
    }
}
