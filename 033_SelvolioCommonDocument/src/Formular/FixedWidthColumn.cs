/*
 * A column with a set outer width. ContentWidth subtracts the padding, so 10 cm with a
 * Padding.Horizontal of 2 cm leaves 8 cm.
 */
namespace Selvolio.Common.Document.Formular
{
    public class FixedWidthColumn : Column, IWidth
    {
        public FixedWidthColumn(Core.Length width)
        {
            this.Width = width;
        }

        public Core.Length Width { get; set; }

        public Core.Length ContentWidth
        {
            get { return this.Width - Padding.Horizontal; }
        }
    }
}
