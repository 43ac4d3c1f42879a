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

        // The cost sheet's printer (041) gives no ratios: its columns share the width evenly.
        Proportional = None,

        // The printing part names these so: the default column shares the rest evenly, a relative one by its ratio.
        Default = None,

        AutoRelative = None,

        KeepRelativeRatio = Relative,

        AutoRelativeWithMinWidth = Relative,

        Fixed = Absolute,
    }
}
