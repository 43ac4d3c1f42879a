/*
 * Adds a width, word-wrap flag, text alignments and a height range to a text element. The maximal
 * height may be left null.
 */
namespace Selvolio.Common.Document.Formular
{
    public abstract class FlexibleHeightTextElemet : TextElement, IWidth
    {
        public Core.Length MinimalHeight { get; set; }
        public Core.Length? MaximalHeight { get; set; }
        public Core.Length Width { get; set; }
        public bool AllowWordWrap { get; set; }
        public Core.Alignment HorizontalTextAlignment { get; set; }
        public Core.Alignment VerticalTextAlignment { get; set; }

        /// <summary>
        /// Setting both bounds to one value pins the element to that height.
        /// </summary>
        public void SetFixedSize(Core.Length height)
        {
            this.MinimalHeight = height;
            this.MaximalHeight = height;
        }

        public Core.Length TextWidth
        {
            // Example: a width of 6 cm with a Padding.Horizontal of 1 cm leaves 5 cm for the text.
            get { return this.Width - this.Padding.Horizontal; }
        }
    }
}
