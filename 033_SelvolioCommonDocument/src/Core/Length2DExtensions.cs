/*
 * Measures distances between points in millimetres using decimal differences. DistanceTo converts
 * to double only for the square root: from (0, 0) to (3 mm, 4 mm) gives 9 + 16 = 25, so 5 mm.
 */
using System;

namespace Selvolio.Common.Document.Core
{
    public static class Length2DExtensions
    {
        public static Length DistanceTo(this Length2D origin, Length2D target)
        {
            decimal differenceX = origin.X.InMillimeter - target.X.InMillimeter;
            decimal differenceY = origin.Y.InMillimeter - target.Y.InMillimeter;
            return Length.FromMillimeter(Math.Sqrt((double)(differenceX * differenceX + differenceY * differenceY)));
        }

        /// <summary>
        /// Skips the root, so distances can be compared while staying in decimal.
        /// </summary>
        public static decimal DistanceSquaredInMillimeterSquared(this Length2D origin, Length2D target)
        {
            decimal differenceX = origin.X.InMillimeter - target.X.InMillimeter;
            decimal differenceY = origin.Y.InMillimeter - target.Y.InMillimeter;
            return (differenceX * differenceX + differenceY * differenceY);
        }
    }
}
