/*
 * Contract for a form part that measures itself for a width, tells whether it fits an area, and
 * advances into areas until IsDone.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal interface IFormularPartPrinter
    {
        Boolean IsDone { get; }

        Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, Boolean isFirstElement);

        bool CanProceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement);

        Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth);
    }

}
