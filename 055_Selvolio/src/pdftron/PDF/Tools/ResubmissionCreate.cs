/*
 * A PDF tool that adds a single free-text stamp made of the resubmission label and
 * ToolManager.ResubmissionDate. The stamp is placed in one of three ways: at a default position
 * read from Stamp.ini, by a mouse or stylus press on a page, or by moving the existing stamp to a
 * screen point. Every new stamp goes through CreateStamp, which adds it to the page, saves the
 * document, redraws it and raises the added event. SaveStandardResubmissionStamp writes the
 * current stamp's corner back as the new default.
 */
using pdftron.PDF.Annots;
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Input;

namespace pdftron.PDF.Tools
{
    /// <summary>
    /// The resubmission stamp (Wiedervorlage): a free text annotation like the deadline stamp,
    /// placed from the position stored in Stamp.ini [Wiedervorlage] or by a click on a page.
    /// </summary>
    public class ResubmissionCreate : SimpleShapeCreate
    {
        /// <summary>
        /// Page units. CreateStamp and the move path build the rectangle from (x, y) to (x + 200, y
        /// - 19), so y is the top edge; at the default 380;769 the stamp spans 380 to 580 and 750
        /// to 769.
        /// </summary>
        protected const int STAMP_WIDTH = 200;
        protected const int STAMP_HEIGHT = 19;
        protected const string RESUBMISSION_STAMP_TEXT = "WIEDERVORLAGE: ";
        internal const string STAMP_TITLE = "SELVOLIO_WIEDERVORLAGENSTEMPEL";

        public ResubmissionCreate(PDFViewWPF view, ToolManager manager) : base(view, manager)
        {
            using (MemoryStream curMemoryStream = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                // The override cursor applies to the whole application for as long as it is set.
                Mouse.OverrideCursor = new Cursor(curMemoryStream);
            }
        }

        /// <summary>
        /// Places the stamp on page 1 at the position stored in Stamp.ini, or below the deadline
        /// stamp's default (380;769) when none is stored.
        /// </summary>
        public void CreateStandardResubmissionStamp()
        {
            double x = 380;
            double y = 769;

            try
            {
                string platz = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Wiedervorlage", "Position", x.ToString() + ";" + y.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));

                // With fewer than two parts the defaults stay. If y fails to parse after x
                // succeeded, the stored x is kept with the default y.
                if (!string.IsNullOrEmpty(platz) && platz.Split(';').Count() >= 2)
                {
                    x = Convert.ToDouble(platz.Split(';')[0]);
                    y = Convert.ToDouble(platz.Split(';')[1]);
                }
            }
            catch (Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardResubmissionStamp: " + ex.Message);
            }

            // This path always places the stamp on page 1.
            CreateStamp(1, x, y);

            // Only this placement path clears stamp mode.
            mToolManager.IsStampMode = false;
            mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
        }

        /// <summary>
        /// Stores the current stamp position as the new default that CreateStandardResubmissionStamp reads.
        /// </summary>
        public void SaveStandardResubmissionStamp()
        {
            try
            {
                Annot annot = ToolManager.GetResubmissionStampAnnotation();

                if (annot != null)
                {
                    Rect position = annot.GetRect();
                    // Stored as "x1;y2", the same form that CreateStandardResubmissionStamp splits
                    // on ';'.
                    galvolin.common.ramain.RARuntime.Instance.RAPutProfile("Wiedervorlage", "Position", position.x1.ToString() + ";" + position.y2.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                }
                else
                {
                    ToolManager.WriteLogFile("SaveStandardResubmissionStamp: ResubmissionStampAnnotation does not exist");
                }
            }
            catch (Exception ex)
            {
                // The message is shown to the user, and the full exception is written to the log.
                System.Windows.Forms.MessageBox.Show(ex.Message);
                ToolManager.WriteLogFile("Error-SaveStandardResubmissionStamp: " + ex.ToString());
            }
        }

        /// <summary>
        /// x and y arrive in screen coordinates and are converted in place to page coordinates.
        /// </summary>
        public void MoveResubmissionStampToCursorPosition(double x, double y)
        {
            Annot annot = mToolManager.GetResubmissionStampAnnotation();

            if (annot != null)
            {
                int pageNum = mPDFView.GetPageNumberFromScreenPt(x, y);

                // A page number of 0 or less means the point is on no page; the stamp is then left
                // where it is.
                if (pageNum > 0)
                {
                    mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNum);
                    // The stamp is rebuilt at the new corner with the same 200×19 size.
                    annot.SetRect(new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT));
                    mPDFView.Update(annot, pageNum);
                    // A move raises the edited event, not the added event.
                    mToolManager.RaiseAnnotationEditedEvent(annot);
                }
            }
        }

        internal override void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e)
        {
            // Stylus input also raises mouse events; StylusDownHandler already handles the press.
            if (e.StylusDevice != null)
            {
                return;
            }

            ProcessInputDown(e);
        }

        internal override void StylusDownHandler(object sender, StylusDownEventArgs e)
        {
            base.StylusDownHandler(sender, e);
            ProcessInputDown(e);
            // Marked handled so the stylus press is not processed further.
            e.Handled = true;
        }

        void ProcessInputDown(InputEventArgs e)
        {
            Point pos = Tool.GetPosition(e, mPDFView);
            int pageNum = mPDFView.GetPageNumberFromScreenPt(pos.X, pos.Y);

            if (pageNum > 0)
            {
                double x = pos.X;
                double y = pos.Y;
                mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNum);
                CreateStamp(pageNum, x, y);
                mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
            }

            // This runs whether or not the press hit a page, so a press outside every page ends
            // the tool without placing a stamp.
            EndCurrentTool(ToolManager.ToolType.e_pan);
        }

        /// <summary>
        /// The stamp in the deadline stamp's look: blue border, red Helvetica 14 text.
        /// </summary>
        private void CreateStamp(int pageNum, double x, double y)
        {
            PDFDoc doc = mPDFView.GetDoc();
            Page page = doc.GetPage(pageNum);

            FreeText stamp = FreeText.Create(doc, new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT));
            stamp.SetBorderEffectIntensity(CumulativeRotation);
            stamp.SetContents(RESUBMISSION_STAMP_TEXT + ToolManager.ResubmissionDate);
            stamp.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 2, 2, 2));

            ColorPt borderColor = new ColorPt();
            // Colour channels run from 0 to 1, so 68, 114 and 196 are divided by 255 (about 0.267,
            // 0.447 and 0.769). The 3 passed to the setters below is the number of components
            // (RGB).
            borderColor.Set(68 / 255.0, 114 / 255.0, 196 / 255.0);
            stamp.SetLineColor(borderColor, 3);
            ColorPt textColor = new ColorPt();
            textColor.Set(1.0, 0.0, 0.0);
            stamp.SetTextColor(textColor, 3);

            stamp.SetFontSize(14.0);
            // Invariant culture keeps '.' as the decimal separator that PDF content syntax needs;
            // under a comma locale the appearance string would not parse.
            stamp.SetDefaultAppearance((68 / 255.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " " + (114 / 255.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " " + (196 / 255.0).ToString(System.Globalization.CultureInfo.InvariantCulture) + " rg /Helv 14.0 Tf ");
            stamp.SetTitle(STAMP_TITLE);

            page.AnnotPushBack(stamp);
            // The appearance is refreshed only after the stamp has been added to the page.
            stamp.RefreshAppearance();

            // Each new stamp saves the document right away, before the view is updated and
            // listeners are told.
            mToolManager.SaveCurrentDocument();
            mPDFView.Update(stamp, pageNum);
            mToolManager.RaiseAnnotationAddedEvent(stamp);
        }
    }
}
