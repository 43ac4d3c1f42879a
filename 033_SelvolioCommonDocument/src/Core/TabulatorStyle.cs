namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// Decimal lines the text up on its decimal separator.
    /// </summary>
    public enum TabulatorStyle
    {
        Default = 0,

        Left,

        Right,

        Center,

        Decimal,

        // The printing part names the default stop so.
        Null = Default,
    }
}
