/*
 * Sums and clamps Lengths. The range overloads check their bounds, then pass a Skip/Take slice to
 * the plain Sum, which folds from Length.Zero.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Document.Core
{
    public static class LengthExtensions
    {
        public static Length Sum(this IEnumerable<Length> lengths)
        {
            if (lengths == null)
            {
                throw new ArgumentNullException("lengths");
            }

            // Empty input yields Length.Zero; the lambda's += just returns sum + current.
            return lengths.Aggregate(Length.Zero, (sum, current) => sum += current);
        }

        public static Length Sum(this IEnumerable<Length> lengths, int startIndex)
        {
            if (lengths == null)
            {
                throw new ArgumentNullException("lengths");
            }
            // startIndex may equal the count, which sums nothing and returns zero. Count() walks
            // the sequence before the sum walks it again.
            if ((startIndex < 0) || (startIndex > lengths.Count()))
            {
                throw new ArgumentOutOfRangeException();
            }

            return Sum(lengths.Skip(startIndex));
        }

        public static Length Sum(this IEnumerable<Length> lengths, int startIndex, int count)
        {
            if (lengths == null)
            {
                throw new ArgumentNullException("lengths");
            }
            // The slice must end within the sequence: with 5 items, start 3 and count 2 pass, but
            // count 3 throws.
            if ((startIndex < 0) || (count < 0) || (startIndex + count > lengths.Count()))
            {
                throw new ArgumentOutOfRangeException();
            }

            return Sum(lengths.Skip(startIndex).Take(count));
        }

        /// <summary>
        /// A null bound is skipped. min is applied before max, so with min 8 mm and max 6 mm, a 5
        /// mm length becomes 8 mm and then 6 mm.
        /// </summary>
        public static Length MinMax(this Length length, Length? min, Length? max)
        {
            Length returnValue = min.HasValue ? Length.Max(length, min.Value) : length;
            returnValue = max.HasValue ? Length.Min(returnValue, max.Value) : returnValue;
            return returnValue;
        }
    }
}
