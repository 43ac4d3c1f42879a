/*
 * Reduces each column setup to the width numbers a table layout needs, switching on
 * ColumnWidthStyle: a minimum width, a maximum width with a caller's fallback and a relative
 * weight, plus sums of the minimums and weights over a set of columns. Fixed columns pin both
 * minimum and maximum to Width. Auto-relative columns share space by weight, and the weight of a
 * single column agrees with the weight summed over the list.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Selvolio.Common.Document.Core;

    internal static class ColumnSetupExtensions
    {
        /// <summary>
        /// An unset MinWidth counts as zero, so a column without a minimum reserves no space.
        /// </summary>
        public static Length ActualMinWidth(this ColumnSetup setup)
        {
            if (setup == null)
            {
                throw new ArgumentNullException("setup");
            }
            switch (setup.ColumnWidthStyle)
            {
                case ColumnWidthStyle.Fixed:
                    return setup.Width;
                case ColumnWidthStyle.AutoRelative:
                case ColumnWidthStyle.AutoRelativeWithMinWidth:
                    return setup.MinWidth ?? Length.Zero;
                case ColumnWidthStyle.Auto:
                    return setup.MinWidth ?? Length.Zero;
                default:
                    return Length.Zero;
            }
        }


        /// <summary>
        /// Only Fixed and Auto can cap a column; both auto-relative styles take the fallback even
        /// when MaxWidth is set, as does Auto without MaxWidth.
        /// </summary>
        public static Length ActualMaximumOrDefault(this ColumnSetup setup, Length defaultLength)
        {
            if (setup == null)
            {
                throw new ArgumentNullException("setup");
            }
            switch (setup.ColumnWidthStyle)
            {
                case ColumnWidthStyle.Fixed:
                    return setup.Width;
                case ColumnWidthStyle.AutoRelative:
                case ColumnWidthStyle.AutoRelativeWithMinWidth:
                    return defaultLength;
                case ColumnWidthStyle.Auto:
                    return setup.MaxWidth ?? defaultLength;
                default:
                    return defaultLength;
            }
        }

        public static Length ActualMinWidthSum(this IEnumerable<ColumnSetup> setups)
        {
            // A null element throws ArgumentNullException from ActualMinWidth.
            return setups.Select(s => s.ActualMinWidth()).Sum();
        }

        /// <summary>
        /// Example: AutoRelative, AutoRelativeWithMinWidth with ratio 2.5, and Fixed give 1 + 2.5 =
        /// 3.5; Fixed and Auto add nothing.
        /// </summary>
        public static double SumOfRelativeContributions(this IEnumerable<ColumnSetup> setups)
        {
            return setups
                .Where(s => s.ColumnWidthStyle == ColumnWidthStyle.AutoRelativeWithMinWidth || s.ColumnWidthStyle == ColumnWidthStyle.AutoRelative)
                .Sum(s => s.ColumnWidthStyle == ColumnWidthStyle.AutoRelativeWithMinWidth ? s.RelativeRatio : 1);
        }

        /// <summary>
        /// Gives the same weight for one column that SumOfRelativeContributions adds up, so
        /// dividing it by that sum yields the column's share of the total weight.
        /// </summary>
        public static double ActualRelativeRatio(this ColumnSetup setup)
        {
            if (setup == null)
            {
                throw new ArgumentNullException("setup");
            }
            switch (setup.ColumnWidthStyle)
            {
                case ColumnWidthStyle.AutoRelativeWithMinWidth:
                    return setup.RelativeRatio;
                case ColumnWidthStyle.AutoRelative:
                    return 1;
                default:
                    return 0;
            }
        }
    }
}
