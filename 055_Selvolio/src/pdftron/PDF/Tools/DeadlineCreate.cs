using pdftron;
using pdftron.PDF;
using pdftron.PDF.Annots;
using pdftron.SDF;
using pdftron.PDF.Tools;
using System;
using System.Windows;
using System.Windows.Input;
using System.Linq;
using System.Windows.Controls;
using System.Drawing.Drawing2D;
using System.IO;
using Selvolio.Shared.Properties;

namespace pdftron.PDF.Tools
{
    /// <summary>
    /// This class defines the behavior for adding a free text annotation to the PDF document.
    /// </summary>
    public class DeadlineCreate : SimpleShapeCreate
    {
        /// <summary>
        /// Sizes are in PDF page units. Every stamp rect runs STAMP_WIDTH to the right of its
        /// anchor point and STAMP_HEIGHT downward from it.
        /// </summary>
        protected const int STAMP_WIDTH = 200;
        protected const int STAMP_HEIGHT = 19;
        protected const string DEADLINE_STAMP_TEXT = "FRIST: ";

        // Constructor
        public DeadlineCreate(PDFViewWPF view, ToolManager manager): base(view, manager)
        {
            using (System.IO.MemoryStream curMemoryStream = new System.IO.MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new Cursor(curMemoryStream);
            }
        }

        /// <summary>
        /// Places the stamp on page 1 at the position stored in Stamp.ini, or at 380;786 when none
        /// is stored.
        /// </summary>
        public void CreateStandardDeadlineStamp()
        {
            int pageNum = 1;
            double x = 380;
            double y = 786;

            try
            {
                string Platz = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("Frist", "Position", x.ToString() + ";" + y.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));

                if (!string.IsNullOrEmpty(Platz))
                {
                    // Values with fewer than two parts are ignored and the defaults stay. Parse
                    // errors are only logged, and the stamp is still created.
                    if (Platz.Split(';').Count() >= 2)
                    {
                        // Split(';')[0] is x and [1] is y. SaveStandardDeadlineStamp must write
                        // them in this same order.
                        x = Convert.ToDouble(Platz.Split(';')[0]);
                        y = Convert.ToDouble(Platz.Split(';')[1]);
                    }
                }
            }
            catch (Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardDeadlineStamp: " + ex.Message);
            }

            PDFDoc doc = mPDFView.GetDoc();

            Page page = doc.GetPage(pageNum);

            // When creating the FreeText annotation we can specify the font, font size, text color and justification

            Rect pos = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);

            pdftron.PDF.Annots.FreeText dba = pdftron.PDF.Annots.FreeText.Create(doc, pos);
            dba.SetBorderEffectIntensity(CumulativeRotation);
            dba.SetContents(DEADLINE_STAMP_TEXT + ToolManager.DeadlineDate);

            string TextColor = "255,0,0";
            int BorderWidth = 2;
            string LineColor = "68,114,196";

            string Font = "Helv";
            string FontSize = "14.0";

            dba.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, BorderWidth, BorderWidth, BorderWidth));

            //Set border and text color
            ColorPt cp_border_C = new ColorPt();
            ColorPt cp_text_color = new ColorPt();

            // The "r,g,b" strings hold 0..255 channels and are scaled to 0..1. For example, 68
            // becomes about 0.267. The 3 is the number of color components.
            cp_border_C.Set(Convert.ToInt32(LineColor.Split(',')[0]) / 255.0, Convert.ToInt32(LineColor.Split(',')[1]) / 255.0, Convert.ToInt32(LineColor.Split(',')[2]) / 255.0);
            dba.SetLineColor(cp_border_C, 3);

            cp_text_color.Set(Convert.ToInt32(TextColor.Split(',')[0]) / 255.0, Convert.ToInt32(TextColor.Split(',')[1]) / 255.0, Convert.ToInt32(TextColor.Split(',')[2]) / 255.0);
            dba.SetTextColor(cp_text_color, 3);

            //Default appearance
            dba.SetFontSize(Convert.ToDouble(FontSize));
            // The default appearance string needs '.' as the decimal separator, so a comma from
            // the current culture is replaced. For example, "0,2667" becomes "0.2667". "rg" sets
            // the fill color and "Tf" sets the font resource and size.
            dba.SetDefaultAppearance((Convert.ToInt32(LineColor.Split(',')[0]) / 255.0).ToString().Replace(",", ".") + " " + (Convert.ToInt32(LineColor.Split(',')[1]) / 255.0).ToString().Replace(",", ".") + " " + (Convert.ToInt32(LineColor.Split(',')[2]) / 255.0).ToString().Replace(",", ".") + " rg /" + Font + " " + FontSize + " Tf ");
            dba.SetTitle("SELVOLIO_FRISTSTEMPEL");

            // After we create the free text annotation, we add it to page.  
            //similar to pdftron.SDF.DIct.PushBack method that puts the annotation at the end of the 'Annots' array
            page.AnnotPushBack(dba);

            // Automatically update annotation appearance to generate content stream used to render annot within its rect.
            dba.RefreshAppearance();

            // When the annotation is changed, you must call Update to update the screen so it will draw the new contents of the annotation.
            mToolManager.SaveCurrentDocument();
            mPDFView.Update(dba, pageNum);

            // Only this placement path clears stamp mode.
            mToolManager.IsStampMode = false;

            // Modification summation is raised to let consumer know when an annotation has been added
            mToolManager.RaiseAnnotationAddedEvent(dba);

            using (System.IO.MemoryStream curMemoryStream = new System.IO.MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new Cursor(curMemoryStream);
            }

            mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
        }

        /// <summary>
        /// Stores the current stamp position as the new default that CreateStandardDeadlineStamp
        /// reads.
        /// </summary>
        public void SaveStandardDeadlineStamp()
        {
            try
            {
                Annot annot = ToolManager.GetDeadlineStampAnnotation();

                if (annot != null)
                {
                    Rect position = annot.GetRect();

                    double x = position.x1;
                    // x1 and y2 are saved as the x;y pair that CreateStandardDeadlineStamp parses.
                    // The write uses the current culture to format the numbers.
                    double y = position.y2;

                    galvolin.common.ramain.RARuntime.Instance.RAPutProfile("Frist", "Position", x.ToString() + ";" + y.ToString(), Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                }

                else
                {
                    ToolManager.WriteLogFile("SaveStandardDeadlineStamp: DeadlineStampAnnotation does not exist");
                }
            }

            catch (Exception ex)
            {
                // Failures are shown to the user and also logged with the full exception text.
                System.Windows.Forms.MessageBox.Show(ex.Message);
                ToolManager.WriteLogFile("Error-SaveStandardDeadlineStamp: " + ex.ToString());
            }
        }

        /// <summary>
        /// x and y arrive in screen coordinates and are converted in place to page coordinates.
        /// </summary>
        public void MoveDeadlineStampToCursorPosition(double x, double y)
        {
            Annot annot = mToolManager.GetDeadlineStampAnnotation();

            if (annot != null)
            {
                int pageNum = mPDFView.GetPageNumberFromScreenPt(x, y);

                // Only a point over a page moves the stamp. Otherwise nothing changes and no event
                // is raised.
                if (pageNum > 0)
                {
                    mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNum);

                    Rect new_pos = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);
                    annot.SetRect(new_pos);
                    mPDFView.Update(annot, pageNum);

                    // Modification summation is raised to let consumer know when an annotation has been edited
                    mToolManager.RaiseAnnotationEditedEvent(annot);
                }
            }
        }

        internal override void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e)
        {
            // Stylus input also raises mouse events. StylusDownHandler already handles the press,
            // so going on here would create a second stamp.
            if (e.StylusDevice != null)
            {
                return;
            }

            ProcessInputDown(e);
        }

        /// <summary>
        /// This is shared by mouse and stylus input. A click outside any page creates no stamp.
        /// </summary>
        void ProcessInputDown(InputEventArgs e)
        {
            Point pos = Tool.GetPosition(e, mPDFView);

            int pageNum = mPDFView.GetPageNumberFromScreenPt(pos.X, pos.Y);

            if (pageNum > 0)
            {
                double x = pos.X;
                double y = pos.Y;

                mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNum);

                PDFDoc doc = mPDFView.GetDoc();

                Page page = doc.GetPage(pageNum);

                // When creating the FreeText annotation we can specify the font, font size, text color and justification

                Rect pos_rect = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);

                pdftron.PDF.Annots.FreeText dba = pdftron.PDF.Annots.FreeText.Create(doc, pos_rect);
                dba.SetBorderEffectIntensity(CumulativeRotation);
                dba.SetContents(DEADLINE_STAMP_TEXT + ToolManager.DeadlineDate);

                dba.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 1, 1, 1));

                //Set border and text color
                ColorPt cp_border_C = new ColorPt();
                ColorPt cp_text_color = new ColorPt();

                cp_border_C.Set(255.0, 0.0, 0.0);
                dba.SetLineColor(cp_border_C, 3);

                cp_text_color.Set(255.0, 0.0, 0.0);
                dba.SetTextColor(cp_text_color, 3);

                //Default appearance
                dba.SetFontSize(14.0);
                dba.SetTitle("SELVOLIO_FRISTSTEMPEL");

                // After we create the free text annotation, we add it to page.  
                //similar to pdftron.SDF.DIct.PushBack method that puts the annotation at the end of the 'Annots' array
                page.AnnotPushBack(dba);

                // Automatically update annotation appearance to generate content stream used to render annot within its rect.
                dba.RefreshAppearance();

                // When the annotation is changed, you must call Update to update the screen so it will draw the new contents of the annotation.
                mToolManager.SaveCurrentDocument();
                mPDFView.Update(dba, pageNum);

                // Modification summation is raised to let consumer know when an annotation has been added
                mToolManager.RaiseAnnotationAddedEvent(dba);

                using (System.IO.MemoryStream curMemoryStream = new System.IO.MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
                {
                    Mouse.OverrideCursor = new Cursor(curMemoryStream);
                }

                mToolManager.CreateTool(ToolManager.ToolType.e_annot_edit);
            }

            // This runs whether or not a stamp was created, so the tool always ends after one
            // press.
            EndCurrentTool(ToolManager.ToolType.e_pan);
        }

        internal override void StylusDownHandler(object sender, StylusDownEventArgs e)
        {
            base.StylusDownHandler(sender, e);
            ProcessInputDown(e);
            e.Handled = true;
        }
    }
}
