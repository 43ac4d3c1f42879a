/*
 * Holds one column's width settings: a style plus the values each style uses, which are an
 * absolute width, a relative ratio, or an auto priority with optional minimum and maximum bounds.
 * Setters reject out-of-range values and keep MinWidth no greater than MaxWidth whenever both are
 * set, so the order in which the bounds are assigned matters. ToString reports only the values for
 * the current style, and AreEqual compares two setups field by field.
 */
using System;

namespace Selvolio.Common.Document.Core {
    public class ColumnSetup {
        public ColumnWidthStyle ColumnWidthStyle { get; set; }

        public Length? MinWidth {
            get => _minWidth;
            set {
                if (value != null) {
                    if (value.Value < Length.Zero)
                        throw new ArgumentOutOfRangeException("MinWidth cannot be negative.");
                    // This is checked against the current MaxWidth. With Min 10 and Max 20,
                    // setting Min to 30 throws, but setting Max to 40 first and then Min to 30
                    // succeeds.
                    if (_maxWidth != null  &&  _maxWidth < value)
                        throw new ArgumentException("MaxWidth cannot be smaller than MinWidth.");
                }

                _minWidth = value;
            }
        }

        public Length? MaxWidth {
            get => _maxWidth;
            set {
                if (value != null) {
                    // Unlike MinWidth, zero is rejected here. A null value clears the bound and
                    // skips both checks.
                    if (value.Value <= Length.Zero)
                        throw new ArgumentOutOfRangeException("MaxWidth must be positive.");
                    if (_minWidth != null  &&  _minWidth > value)
                        throw new ArgumentException("MaxWidth cannot be smaller than MinWidth.");
                }

                _maxWidth = value;
            }
        }

        public Length Width {
            get => _width;
            set {
                if (value < Length.Zero)
                    throw new ArgumentOutOfRangeException("Width cannot be negative.");

                _width = value;
            }
        }

        public double Priority { get; set; } = 0;

        /// <summary>
        /// Defaults to 1 through the backing field, and zero or negative ratios throw.
        /// </summary>
        public double RelativeRatio {
            get => _relativeRatio;
            set {
                if (value <= 0)
                    throw new ArgumentOutOfRangeException("RelativeRatio must be positive.");

                _relativeRatio = value;
            }
        }

        public bool IgnoreContentForMeasurementMinimum { get; set; } = false;

        public override string ToString() {
            switch (ColumnWidthStyle) {
            case ColumnWidthStyle.None:
                return $"Style: None";
            case ColumnWidthStyle.Absolute:
                return $"Style: Absolute; {nameof(Width)}: {Width}";
            case ColumnWidthStyle.Relative:
                return $"Style: Relativ; {nameof(RelativeRatio)}: {RelativeRatio}";
            case ColumnWidthStyle.Auto:
                return $"Style: Auto; {nameof(Priority)}: {Priority}"
                       + (MinWidth.HasValue ? $"; {nameof(MinWidth)}: {MinWidth}" : "")
                       + (MaxWidth.HasValue ? $"; {nameof(MaxWidth)}: {MaxWidth}" : "");
            }

            // Reached for any style value not handled above.
            return base.ToString();
        }

        internal static bool AreEqual(ColumnSetup x, ColumnSetup y) {
            if (x == null && y == null)
                return true;
            // Exactly one null setup makes the pair unequal.
            if (x == null || y == null)
                return false;

            // Nullable bounds compare equal when both are null, and unequal when only one has a
            // value.
            return x.ColumnWidthStyle == y.ColumnWidthStyle
                   && x.MinWidth == y.MinWidth
                   && x.MaxWidth == y.MaxWidth
                   && x.Width == y.Width
                   && x.Priority == y.Priority
                   && x.RelativeRatio == y.RelativeRatio;
        }

        private Length? _minWidth;
        private Length? _maxWidth;
        private Length _width;
        private double _relativeRatio = 1;
    }
}
