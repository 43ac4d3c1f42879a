namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// Single = 0 is the value when nothing is set.
    /// </summary>
    public enum LineStyle
    {
        Single = 0,

        Dashed,

        DotDashed,

        Dotted,

        Double,

        Thick,

        DoubleDashed,

        // The printing part names these styles so.
        Solid = Single,

        DoubleSolid = Double,

        DashedDotted = DotDashed,
    }
}
