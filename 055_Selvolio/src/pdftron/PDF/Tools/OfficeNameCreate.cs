/*
 * Places two kinds of FreeText stamps on the current PDF and remembers where the office stamp
 * goes. CreateStandardOfficeStamp puts a blue-framed stamp on page 1, at a position read from the
 * user's Stamp.ini. SaveStandardOfficeStamp writes that position back to the same file.
 * MoveOfficeStampToCursorPosition drags the stamp to a screen point. A mouse or stylus press
 * instead creates a red stamp holding ToolManager.DeadlineDate at the press point. Each creation
 * saves the document, refreshes the view, raises the added event and switches to the annotation
 * edit tool.
 */
namespace pdftron.PDF.Tools
{
    using Selvolio.Shared.Properties;
    using System;
    using System.IO;
    using System.Linq;
    using System.Windows.Input;
    
    public class OfficeNameCreate : SimpleShapeCreate
    {
        // defaut stamp dimensions in points.
        protected const int STAMP_WIDTH = 200;
        protected const int STAMP_HEIGHT = 19;
        protected const string OFFICE_STAMP_TEXT = "";

        /// <summary>
        /// Loaded once in the constructor from the Kanzleiname key in the Allgemein section of
        /// Stamp.ini, falling back to an empty string.
        /// </summary>
        private string officeName = string.Empty;

        public OfficeNameCreate(PDFViewWPF view, ToolManager manager) : base(view, manager)
        {
            // The stream is disposed as soon as the Cursor has been built from the embedded
            // resource bytes.
            using (var ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                // Set custom cursor for this tool type.
                Mouse.OverrideCursor = new Cursor(ms);
            }

            officeName = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Allgemein", "Kanzleiname", string.Empty, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
        }

        #region OfficeNameAppearance

        public void CreateStandardOfficeStamp()
        {
            int pageNumber = 1; // Always on first page
            // Fallback position in page points when Stamp.ini has no usable Position entry.
            double x = 380d, y = 840d;

            try
            {
                // The default passed in is the same "x;y" form that SaveStandardOfficeStamp
                // writes. Both sides use current-culture number formatting, so the value reads
                // back as it was written.
                var positionStr = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Allgemein", "Position", x.ToString() + ";" + y.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                // Needs at least two ';' parts; extra parts are ignored. A part that is not a
                // number throws, and is only logged, so x and y keep the values set before the
                // throw.
                if (!string.IsNullOrEmpty(positionStr) && positionStr.Split(';').Count() >= 2)
                {
                    x = Convert.ToDouble(positionStr.Split(';')[0]);
                    y = Convert.ToDouble(positionStr.Split(';')[1]);
                }
            }
            catch (Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardOfficeStamp: " + ex.Message);
            }

            PDFDoc doc = mPDFView.GetDoc();

            Page pg = doc.GetPage(pageNumber);

            // Create a free text annotation in the document at the given point.
            Rect r = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);

            // With the defaults, the rectangle runs from (380, 840) to (580, 821).
            pdftron.PDF.Annots.FreeText annot = pdftron.PDF.Annots.FreeText.Create(doc, r);
            annot.SetBorderEffectIntensity(CumulativeRotation);

            annot.SetContents(OFFICE_STAMP_TEXT);

            string fontName = "Helv";
            string fontSize = "14.0";
            string textColour = @"68,114,196";
            int borderThickness = 2;
            string strokeColor = @"68,114,196";
            ColorPt strokeColourPt = new ColorPt();
            ColorPt textColourPt = new ColorPt();

            annot.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, borderThickness, borderThickness, borderThickness));
            // Each "r,g,b" byte is scaled to the 0..1 range ColorPt uses: 68,114,196 gives about
            // 0.267, 0.447, 0.769.
            strokeColourPt.Set(Convert.ToInt32(strokeColor.Split(',')[0]) / 255d, Convert.ToInt32(strokeColor.Split(',')[1]) / 255d, Convert.ToInt32(strokeColor.Split(',')[2]) / 255d);
            annot.SetLineColor(strokeColourPt, 3);
            textColourPt.Set(Convert.ToInt32(textColour.Split(',')[0]) / 255d, Convert.ToInt32(textColour.Split(',')[1]) / 255d, Convert.ToInt32(textColour.Split(',')[2]) / 255d);
            annot.SetTextColor(textColourPt, 3);

            annot.SetFontSize(Convert.ToDouble(fontSize));
            // Builds a PDF default-appearance string such as "0.266… 0.447… 0.768… rg /Helv 14.0
            // Tf ". The commas are replaced because a culture with a decimal comma would otherwise
            // write "0,266", which is not a valid PDF number.
            annot.SetDefaultAppearance(((Convert.ToInt32(strokeColor.Split(',')[0]) / 255d).ToString().Replace(",", ".") + " " + (Convert.ToInt32(strokeColor.Split(',')[1]) / 255d).ToString().Replace(",", ".") + " " + (Convert.ToInt32(strokeColor.Split(',')[2]) / 255d).ToString().Replace(",", ".")) + " rg /" + fontName + " " + fontSize + " Tf ");

            // This tag marks the annotation as the office stamp, apart from the deadline stamp,
            // which uses SELVOLIO_FRISTSTEMPEL.
            annot.SetCustomData("SELVOLIO-ID", "SELVOLIO_OFFICESTEMPEL");

            // The annotation is added to the page before its appearance is regenerated, and before
            // the document is saved and the view updated.
            pg.AnnotPushBack(annot);
            annot.RefreshAppearance();

            mToolManager.SaveCurrentDocument();
            // Now update the viewer with the page that has been changed.
            mPDFView.Update(annot, pageNumber);

            mToolManager.IsStampMode = false;
            // Raise the annotation added event.
            mToolManager.RaiseAnnotationAddedEvent(annot);

            using (var ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                // Set custom cursor for this tool type.
                Mouse.OverrideCursor = new Cursor(ms);
            }

            // Control passes to the annotation edit tool, so the new stamp can be moved or changed
            // right away.
            mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
        }

        public void SaveStandardOfficeStamp()
        {
            try
            {
                var officeStampAnnotation = this.ToolManager.GetDeadlineStampAnnotation();
                if (null != officeStampAnnotation)
                {
                    // Keeps x1 and y2, the left and upper edges. This is the same corner the
                    // create and move methods pass as (x, y), so the stamp comes back at the same
                    // place.
                    var rect = officeStampAnnotation.GetRect();
                    double x = rect.x1;
                    double y = rect.y2;

                    galvolin.common.ramain.RARuntime.Instance.RAPutProfile("Allgemein", "Position", x.ToString() + ";" + y.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                }
                else
                {
                    this.ToolManager.WriteLogFile("SaveStandardOfficeStamp: OfficeStampAnnotation does not exist");
                }
            }
            catch (Exception ex)
            {
                // Failures are shown to the user and also logged with the full exception text.
                System.Windows.Forms.MessageBox.Show(ex.Message);
                this.ToolManager.WriteLogFile("Error-SaveStandardOfficeStamp: " + ex.ToString());
            }
        }

        public void MoveOfficeStampToCursorPosition(double x, double y)
        {
            Annot annotation = mToolManager.GetOfficeStampAnnotation();
            if (null != annotation)
            {
                int pagenumber = mPDFView.GetPageNumberFromScreenPt(x, y);
                if (pagenumber > 0)
                {
                    // Converts the screen point in place to page coordinates for the page under
                    // the cursor. A point outside all pages gives a page number of 0 or less, and
                    // nothing moves.
                    mPDFView.ConvScreenPtToPagePt(ref x, ref y, pagenumber);

                    Rect r = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);

                    annotation.SetRect(r);

                    mPDFView.Update(annotation, pagenumber);

                    mToolManager.RaiseAnnotationEditedEvent(annotation);
                }
            }
        }

        #endregion OfficeNameAppearance

        #region MouseAndStylus

        internal override void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e)
        {
            // Stylus presses are handled in StylusDownHandler. Ignoring the mouse events WPF
            // raises from a stylus stops one tap from creating two stamps.
            if (null != e.StylusDevice)
            {
                return;
            }

            ProcessInputDown(e);
        }

        private void ProcessInputDown(InputEventArgs e)
        {
            var p = GetPosition(e, this.mPDFView);
            int pageNumber = this.mPDFView.GetPageNumberFromScreenPt(p.X, p.Y);
            if (pageNumber > 0)
            {
                double x = p.X, y = p.Y;
                mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNumber);

                PDFDoc doc = mPDFView.GetDoc();

                Page pg = doc.GetPage(pageNumber);

                // Create a free text annotation in the document at the given point.
                Rect r = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);

                pdftron.PDF.Annots.FreeText annot = pdftron.PDF.Annots.FreeText.Create(doc, r);
                annot.SetBorderEffectIntensity(CumulativeRotation);

                // A null DeadlineDate gives a stamp with empty contents rather than an error.
                annot.SetContents(ToolManager.DeadlineDate ?? string.Empty);

                annot.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 1d, 1d, 1d));
                annot.SetLineColor(new ColorPt(255d, 0, 0), 3);
                annot.SetTextColor(new ColorPt(255d, 0, 0), 3);

                annot.SetFontSize(14);

                annot.SetCustomData("SELVOLIO-ID", "SELVOLIO_FRISTSTEMPEL");

                pg.AnnotPushBack(annot);
                annot.RefreshAppearance();

                mToolManager.SaveCurrentDocument();
                // Now update the viewer with the page that has been changed.
                mPDFView.Update(annot, pageNumber);

                // Raise the annotation added event.
                mToolManager.RaiseAnnotationAddedEvent(annot);

                using (var ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
                {
                    // Set custom cursor for this tool type.
                    Mouse.OverrideCursor = new Cursor(ms);
                }

                mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
            }

            // Runs whether or not a stamp was created, so a press outside any page still ends this
            // tool and returns to panning.
            this.EndCurrentTool(ToolManager.ToolType.e_pan);
        }

        internal override void StylusDownHandler(object sender, StylusDownEventArgs e)
        {
            base.StylusDownHandler(sender, e);
            // Stylus input takes the same creation path as the mouse. Marking the event handled
            // keeps it from reaching other handlers.
            ProcessInputDown(e);
            e.Handled = true;
        }

        #endregion MouseAndStylus
    }
}
