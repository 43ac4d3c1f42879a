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
    }
}
