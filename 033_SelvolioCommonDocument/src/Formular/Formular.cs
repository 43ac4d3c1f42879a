/*
 * Describes a form page: its content rectangle, one FixedWidthColumn as root content, and
 * page-number settings. The defaults are 8-point Arial in black, aligned Far both horizontally and
 * vertically. The number is printed only if PrintPageNumber is set.
 */
using Selvolio.Common.Document.Core;
using System;
using System.Drawing;

namespace Selvolio.Common.Document.Formular
{
    public class Formular
    {
        public Font PageNumberFont { get; set; } = new Font("Arial", 8);
        public Core.Color PageNumberColor { get; set; } = Core.Color.Black;
        public Core.Alignment PageNumberHorizontalAlignment { get; set; } = Core.Alignment.Far;
        public Core.Alignment PageNumberVerticalAlignment { get; set; } = Core.Alignment.Far;
        public Margins PageNumberPadding { get; } = new Margins(Length.Centimeter * 0.6, Length.Centimeter * 0.7);

        public Formular(Core.Rectangle pageContent)
        {
            // Null is rejected because the root column's width is read from this rectangle on the
            // next line.
            this.PageContent = pageContent ?? throw new ArgumentNullException(nameof(pageContent));
            // The width is copied once, so assigning a new PageContent later leaves the column's
            // width unchanged.
            this.Content = new FixedWidthColumn(this.PageContent.Width);
        }

        public Core.Rectangle PageContent { get; set; }
        public FixedWidthColumn Content { get; }
        public bool PrintPageNumber { get; set; }
    }
}
