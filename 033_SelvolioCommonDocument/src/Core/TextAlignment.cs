namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// Default leaves the alignment to the parent part.
    /// </summary>
    public enum TextAlignment
    {
        Default = 0,

        Left,

        Right,

        Center,

        Justified,

        // Justified and stretched to the full width (the printing part).
        BlockJustified,

        // The printing part names the default so.
        UpperLeft = Default,
    }
}
