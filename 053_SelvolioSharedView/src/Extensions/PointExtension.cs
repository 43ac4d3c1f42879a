/*
 * Euclidean distance between two points. For example, (0,0) and (3,4) are 5 apart.
 */
using System;
using System.Windows;

namespace Selvolio.Shared.View.Extensions
{
    public static class PointExtension
    {
        public static double GetDistance(this Point p1, Point p2)
        {
            var ys = p1.X - p2.X;
            var xs = p1.Y - p2.Y;

            return Math.Sqrt(ys * ys + xs * xs);
        }
    }
}
