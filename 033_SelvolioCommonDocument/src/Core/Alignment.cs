namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// The meaning of Default depends on the caller; GetAlignedArea reads it as Near horizontally
    /// and Center vertically.
    /// </summary>
    public enum Alignment
    {
        Default = 0,
        Near,
        Center,
        Far,
        Inner,
        Outer,
    }
}
