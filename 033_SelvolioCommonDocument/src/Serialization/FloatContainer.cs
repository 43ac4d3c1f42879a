/*
 * Serializable form of a container of floating cells, used for the header and footer: capture
 * wraps each cell, and ApplyTo adds each cell's rebuilt content to the target in order, then sets
 * that cell's text properties, margins, padding and alignments.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System.Collections.Generic;
    using Core;
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class FloatContainer : DocumentPart
    {
        [DataMember(EmitDefaultValue = false, Name = "cells")]
        public List<FloatingCell> Cells { get; set; }

        public FloatContainer()
        {
        }

        public FloatContainer(IFloatContainer floatContainer)
            : base(floatContainer)
        {
            Cells = new List<FloatingCell>();
            foreach (var flCell in floatContainer.Cells)
            {
                Cells.Add(new FloatingCell(flCell));
            }
        }

        public void ApplyTo(IFloatContainer floatContainer)
        {
            base.ApplyTo(floatContainer);
            foreach (var flCell in Cells)
            {
                // The cell is added with Alignment.Default; the stored alignments are set by
                // flCell.ApplyTo right after.
                var coreFlCell = floatContainer.Add(
                    flCell.BuildContent(),
                    Alignment.Default,
                    Alignment.Default);

                flCell.ApplyTo(coreFlCell);
            }
        }
    }
}
