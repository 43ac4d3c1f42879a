/*
 * Placement along one axis. The aliases map horizontal and vertical names onto the same values, so
 * Left and Top are both Near.
 */
namespace Selvolio.Common.Document.Core
{
    public enum Alignment
    {
        Default = 0,
        Near,
        Center,
        Far,
        Inner,
        Outer,

        Fill,

        // The printing part names these alignments so.
        Unset = Default,

        Justified = Default,

        Left = Near,

        Top = Near,

        Right = Far,

        Bottom = Far,

        PageInnerEdge = Inner,

        PageOuterEdge = Outer,
    }
}
