namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// None = 0 is what an unset value defaults to.
    /// </summary>
    public enum ColumnWidthStyle
    {
        None = 0,

        Absolute,

        Relative,

        Auto,

        Proportional = Relative
    }
}
