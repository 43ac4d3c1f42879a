using System;

namespace Selvolio.Common.Document.Core
{
    /// <summary>
    /// Values are bit flags. The value 2 is unused, so Top is 4.
    /// </summary>
    [Flags()]
    public enum BorderLocations
    {
        None            =  0,

        Left            =  1,
        Top             =  4,
        Right           =  8,
        Bottom          = 16,
        Vertical        = 32,
        Horizontal      = 64,

        /// <summary>
        /// Outer is made of the four edges, Inner is the lines between cells, and All covers both.
        /// </summary>
        Outer           = Left + Top + Right + Bottom,
        Inner           = Vertical + Horizontal,
        All             = Outer + Inner,

        AllHorizontal   = Top + Bottom + Horizontal,
        AllVertical     = Left + Right + Vertical,

        // The names the cost-risk exporters (041) use for the same lines.
        Inside          = Inner,
        Outside         = Outer,
        LeftRight       = Left + Right,
        TopBottom       = Top + Bottom,
        VerticalInside  = Vertical,

        // The printing part names the lines between cells so.
        InnerVertical   = Vertical,
        InnerHorizontal = Horizontal,

    }
}
