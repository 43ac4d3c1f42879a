/*
 * Vertical gap element with a fixed, non-negative height. It carries two page-edge flags that are
 * both true by default.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class VerticalSpace : IElement
    {
        public Length Height { get; }
        public Length2D Size => new Length2D(Length.Zero, Height);
        public bool IgnoreAtTopOfPage { get; set; } = true;
        public bool CanShrinkAtBottomOfPage { get; set; } = true;

        public VerticalSpace(Length height)
        {
            // A height of zero is allowed; only a negative height throws.
            if (height < Length.Zero)
            {
                throw new ArgumentException("Cannot be negative.", nameof(height));
            }
            Height = height;
        }
    }
}
