namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// The default value of this enum is Source.
    /// </summary>
    public enum ValueSource
    {
        Source,

        Absolute,

        Relative
    }
}
