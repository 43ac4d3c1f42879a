/*
 * Units a Length can be given in; each Length2D factory uses one.
 */
namespace Selvolio.Common.Document.Core
{
    public enum LengthUnit
    {
        Millimeter,
        Inch,
        Point,
        Document,
        Twip
    }
}
