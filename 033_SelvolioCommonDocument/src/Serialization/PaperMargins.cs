/*
 * Serializable page setup: an optional preferred portrait paper size, the four paper margins, the
 * landscape flag, and the header and footer heights. The Core.PaperMargins constructor captures
 * all of them. ApplyTo writes them back onto an existing Core.PaperMargins, turning each Length
 * into a Core.Length.
 */
using System.Runtime.Serialization;

using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class PaperMargins
    {
        [DataMember(Name = "preferredPaperSizeInPortrait", EmitDefaultValue = false)]
        public Length2D PreferredPaperSizeInPortrait { get; set; }
        [DataMember(Name = "leftPaperMargin", EmitDefaultValue = false)]
        public Length LeftPaperMargin { get; set; }
        [DataMember(Name = "rightPaperMargin", EmitDefaultValue = false)]
        public Length RightPaperMargin { get; set; }
        [DataMember(Name = "topPaperMargin", EmitDefaultValue = false)]
        public Length TopPaperMargin { get; set; }
        [DataMember(Name = "bottomPaperMargin", EmitDefaultValue = false)]
        public Length BottomPaperMargin { get; set; }
        [DataMember(Name = "isLandscape", EmitDefaultValue = false)]
        public bool IsLandscape { get; set; }
        [DataMember(Name = "headerHeight", EmitDefaultValue = false)]
        public Length HeaderHeight { get; set; }
        [DataMember(Name = "footerHeight", EmitDefaultValue = false)]
        public Length FooterHeight { get; set; }

        public PaperMargins()
        {
        }

        public PaperMargins(Core.PaperMargins paperMargins)
        {
            // The preferred size is nullable in Core.PaperMargins; without a value it stays null
            // and the data contract leaves it out.
            PreferredPaperSizeInPortrait = paperMargins.PreferredPaperSizeInPortrait.HasValue ? new Length2D(paperMargins.PreferredPaperSizeInPortrait.Value) : null;
            // The margins and heights are wrapped even when they are zero, so each of them gets an
            // entry of its own in the output.
            LeftPaperMargin = new Length(paperMargins.LeftPaperMargin);
            RightPaperMargin = new Length(paperMargins.RightPaperMargin);
            TopPaperMargin = new Length(paperMargins.TopPaperMargin);
            BottomPaperMargin = new Length(paperMargins.BottomPaperMargin);
            IsLandscape = paperMargins.IsLandscape;
            HeaderHeight = new Length(paperMargins.HeaderHeight);
            FooterHeight = new Length(paperMargins.FooterHeight);
        }

        public void ApplyTo(Core.PaperMargins paperMargins)
        {
            // A missing preferred size leaves the target's current value untouched instead of
            // clearing it.
            if (this.PreferredPaperSizeInPortrait != null)
            {
                paperMargins.PreferredPaperSizeInPortrait = this.PreferredPaperSizeInPortrait.AsCoreLength2D();
            }
            // A missing margin or height reads as 0 mm through AsCoreLength, so these assignments
            // always overwrite the target.
            paperMargins.LeftPaperMargin = this.LeftPaperMargin.AsCoreLength();
            paperMargins.RightPaperMargin= this.RightPaperMargin.AsCoreLength();
            paperMargins.TopPaperMargin = this.TopPaperMargin.AsCoreLength();
            paperMargins.BottomPaperMargin = this.BottomPaperMargin.AsCoreLength();
            // A false flag is left out by the data contract and reads back as the default false,
            // so portrait survives the round trip.
            paperMargins.IsLandscape = this.IsLandscape;
            paperMargins.HeaderHeight = this.HeaderHeight.AsCoreLength();
            paperMargins.FooterHeight = this.FooterHeight.AsCoreLength();
        }
    }
}
