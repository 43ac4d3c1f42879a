namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// The default value of this enum is Source.
    /// </summary>
    public enum ValueSource
    {
        Source,

        Absolute,

        Relative,

        /// <summary> A size given as a step over the parent's, as the cost-risk printer (041) sets it. </summary>
        Tag = Relative
    }
}
