/*
 * An inclusive integer interval given by a start Index and a Count, with value equality, overlap
 * and membership tests. MaxIndex is the last covered index: Index 3 with Count 4 covers 3 to 6 and
 * prints as "(3=>6)".
 */
using System;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class Range
    {
        public Int32 Index { get; }

        public Int32 Count { get; }

        public Int32 MaxIndex => Index + Count - 1;

        public Range(Int32 index, Int32 count)
        {
            Index = index;
            Count = count;
        }

        public override bool Equals(object other)
        {
            // Reference comparison, because other is typed as object.
            if (this == other)
            {
                return true;
            }
            if (other == null)
            {
                return false;
            }

            var otherRange = other as Range;

            return otherRange != null &&
                   Index == otherRange.Index &&
                   Count == otherRange.Count;
        }

        public override int GetHashCode()
        {
            return new { Index, Count }.GetHashCode();
        }

        public override string ToString()
        {
            return $"({Index}=>{MaxIndex})";
        }

        public bool HasOverlap(Range other)
        {
            if (other == null)
            {
                throw new ArgumentNullException(nameof(other));
            }

            // Overlap unless other ends before this starts or starts after this ends. Example:
            // (3,4) and (6,2) share index 6, so the result is true.
            return !(other.Index + other.Count - 1 < Index || other.Index > Index + Count - 1);
        }

        public bool Contains(int index)
        {
            // Same bounds as Index..MaxIndex written half-open; with Count 0 nothing is contained.
            return Index <= index && index < Index + Count;
        }
    }
}
