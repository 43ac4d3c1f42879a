/*
 * Places and repositions the incoming-mail receipt stamp, a FreeText annotation reading
 * "EINGEGANGEN: " plus the tool manager's receipt date, with an optional office-name FreeText
 * stamp above it. The constructor reads the office name from Stamp.ini in the user data folder,
 * and that value decides whether the office stamp exists and which offsets apply everywhere else.
 * CreateStandardReceiptStamp reads a saved position from the same file and builds the stamps on
 * page 1, while a mouse click or stylus tap builds one receipt stamp at the pointer.
 * SaveStandardReceiptStamp writes the current receipt position and office text back to Stamp.ini,
 * so the next standard creation reproduces them. The Move methods restack whichever stamps the
 * tool manager finds, downward from a screen point, 17 units apart.
 */
using System;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using pdftron.PDF;
using pdftron.PDF.Tools;
using System.Windows.Controls.Primitives;
using pdftron.SDF;
using pdftron.PDF.Annots;

using Selvolio.Shared.Properties;
using galvolin.common.ramain;

namespace pdftron.PDF.Tools
{
    /// <summary>
    /// Tool that places an incoming-mail stamp as a FreeText annotation, optionally with an
    /// office-name stamp above it. Stamps are found again later by their custom data "SELVOLIO-ID",
    /// so that key and its values must stay in step with the lookups.
    /// </summary>
    public class ReceiptCreate : SimpleShapeCreate
    {
        /// <summary>
        /// Stamp size in page units. Every rectangle here is built as (x, y, x + 200, y - 19), so
        /// the given point is the stamp's top-left corner on PDF's upward y axis.
        /// </summary>
        protected const int STAMP_WIDTH = 200;
        protected const int STAMP_HEIGHT = 19;
        protected const String RECEIPT_STAMP_TEXT = "EINGEGANGEN: ";

        /// <summary>
        /// Empty means no office stamp is created, and the +17 offsets in the create and save
        /// methods are skipped.
        /// </summary>
        string officeName = string.Empty;

        public ReceiptCreate(PDFViewWPF view, ToolManager manager) : base(view, manager)
        {
            // The cursor is built from embedded resource bytes. The stream is disposed right after
            // the Cursor is constructed.
            using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
            }

            // Reads Allgemein/Kanzleiname and falls back to an empty string, which turns the
            // office stamp off for this tool instance.
            officeName = RARuntime.Instance.RAGetProfile("Allgemein", "Kanzleiname", string.Empty, Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
        }

        public void CreateStandardReceiptStamp()
        {
            // Standard stamps always go on page 1, whatever page is being viewed.
            int pageNum = 1;
            double dStampPosX = 380;
            double dStampPosY = 820;

            if(!string.IsNullOrEmpty(officeName))
            {
                dStampPosX = 380;
                dStampPosY = 837;
            }

            try
            {
                // The stored value is "X;Y", written with the current culture's ToString. ';' is
                // the separator because a culture with comma decimals writes "380,5".
                string sPos = RARuntime.Instance.RAGetProfile("Posteingang", "Position", dStampPosX.ToString() + ";" + dStampPosY.ToString(), Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                // A value with fewer than two fields keeps the defaults. A parse failure is caught
                // and logged, but if only Y fails, the X already parsed is kept.
                if(!string.IsNullOrEmpty(sPos) && sPos.Split(';').Count() >= 2)
                {
                    dStampPosX = Convert.ToDouble(sPos.Split(';')[0]);
                    dStampPosY = Convert.ToDouble(sPos.Split(';')[1]);
                }
            }
            catch(Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardReceiptStamp: " + ex.Message);
            }
            PDFDoc doc = mPDFView.GetDoc();
            Page page = doc.GetPage(pageNum);
            // Default trace without an office name: x runs 380..580 and y runs 801..820.
            Rect StampRect = new Rect(dStampPosX, dStampPosY, dStampPosX + STAMP_WIDTH, dStampPosY - STAMP_HEIGHT);

            if (!string.IsNullOrEmpty(officeName))
            {
                FreeText Office = FreeText.Create(doc, StampRect);
                Office.SetBorderEffectIntensity(CumulativeRotation);
                Office.SetContents(officeName);

                // Office stamp settings
                string sOfficeStampFontName = RARuntime.Instance.RAGetProfile("Allgemein", "FontName", "Helv", Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));
                string sOfficeStampFontSize = "14.0";
                string sOfficeStampBorderColor = "68,114,196";
                int iOfficeStampLineWeight = 2;
                string sOfficeStampFontColor = "68,114,196";

                ColorPt cBorderColor = new ColorPt();
                ColorPt cFillColor = new ColorPt();

                // Initialize annotation style
                Office.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, iOfficeStampLineWeight, iOfficeStampLineWeight, iOfficeStampLineWeight));


                // Each "R,G,B" byte is scaled to 0..1 for ColorPt. For example, 68/255 ≈ 0.267 and
                // 196/255 ≈ 0.769.
                cBorderColor.Set(Convert.ToInt32(sOfficeStampBorderColor.Split(',')[0]) / 255.0, Convert.ToInt32(sOfficeStampBorderColor.Split(',')[1]) / 255.0, Convert.ToInt32(sOfficeStampBorderColor.Split(',')[2]) / 255.0);
                Office.SetLineColor(cBorderColor, 3);

                cFillColor.Set(Convert.ToInt32(sOfficeStampFontColor.Split(',')[0]) / 255.0, Convert.ToInt32(sOfficeStampFontColor.Split(',')[1]) / 255.0, Convert.ToInt32(sOfficeStampFontColor.Split(',')[2]) / 255.0);
                Office.SetTextColor(cFillColor, 3);

                Office.SetFontSize(Convert.ToDouble(sOfficeStampFontSize));
                Office.SetQuaddingFormat(1);
                // Builds a PDF default-appearance string "r g b rg /Font size Tf". The Replace
                // matters: in a culture with comma decimals, 0.267 prints as "0,267", which PDF
                // syntax would not read as one number.
                Office.SetDefaultAppearance(
                    (Convert.ToInt32(sOfficeStampBorderColor.Split(',')[0]) / 255.0).ToString().Replace(",", ".")
                    + " " + (Convert.ToInt32(sOfficeStampBorderColor.Split(',')[1]) / 255.0).ToString().Replace(",", ".")
                    + " " + (Convert.ToInt32(sOfficeStampBorderColor.Split(',')[2]) / 255.0).ToString().Replace(",", ".")
                    + " rg /" + sOfficeStampFontName + " " + sOfficeStampFontSize + " Tf ");
                Office.SetCustomData("SELVOLIO-ID", "SELVOLIO_OFFICESTEMPEL");
                page.AnnotPushBack(Office);
                // Regenerates the appearance stream from the properties set above. Without it the
                // viewer would show a stale or missing look.
                Office.RefreshAppearance();

                // Moves the receipt rectangle down by STAMP_HEIGHT - 2 = 17. Trace: the office
                // stamp at y 818..837 leaves the receipt at 801..820, overlapping the office
                // border by 2.
                StampRect = new Rect(StampRect.x1, StampRect.y1 - STAMP_HEIGHT + 2, StampRect.x2, StampRect.y2 - STAMP_HEIGHT + 2);
            }


            String sReceiptStampFontName = "Helv";
            String sReceiptStampFontSize = "14.0";
            String sReceiptStampFontColor = "255,0,0";

            int iReceiptStampLineWeight = 2;
            String sReceiptStampBorderColor = "68,114,196";


            ColorPt cReceiptStampBorderColor = new ColorPt();
            ColorPt cReceiptStampFillColor = new ColorPt();

            FreeText Receipt = FreeText.Create(doc, StampRect);
            Receipt.SetBorderEffectIntensity(CumulativeRotation);
            // ReceiptDate is appended as the manager holds it; no formatting is applied here.
            Receipt.SetContents(RECEIPT_STAMP_TEXT + this.ToolManager.ReceiptDate);


            // Initialize annotation style
            Receipt.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, iReceiptStampLineWeight, iReceiptStampLineWeight, iReceiptStampLineWeight));


            cReceiptStampBorderColor.Set(Convert.ToInt32(sReceiptStampBorderColor.Split(',')[0]) / 255.0, Convert.ToInt32(sReceiptStampBorderColor.Split(',')[1]) / 255.0, Convert.ToInt32(sReceiptStampBorderColor.Split(',')[2]) / 255.0);
            Receipt.SetLineColor(cReceiptStampBorderColor, 3);

            cReceiptStampFillColor.Set(Convert.ToInt32(sReceiptStampFontColor.Split(',')[0]) / 255.0, Convert.ToInt32(sReceiptStampFontColor.Split(',')[1]) / 255.0, Convert.ToInt32(sReceiptStampFontColor.Split(',')[2]) / 255.0);
            Receipt.SetTextColor(cReceiptStampFillColor, 3);

            Receipt.SetFontSize(Convert.ToDouble(sReceiptStampFontSize));
            Receipt.SetDefaultAppearance(
                (Convert.ToInt32(sReceiptStampBorderColor.Split(',')[0]) / 255.0).ToString().Replace(",", ".")
                + " " + (Convert.ToInt32(sReceiptStampBorderColor.Split(',')[1]) / 255.0).ToString().Replace(",", ".")
                + " " + (Convert.ToInt32(sReceiptStampBorderColor.Split(',')[2]) / 255.0).ToString().Replace(",", ".")
                + " rg /" + sReceiptStampFontName + " " + sReceiptStampFontSize + " Tf ");
            Receipt.SetCustomData("SELVOLIO-ID", "SELVOLIO_EINGANGSSTEMPEL");
            page.AnnotPushBack(Receipt);
            Receipt.RefreshAppearance();

            // The document is saved before the view is updated, so the stored file already
            // contains the new stamp when listeners get the added event.
            mToolManager.SaveCurrentDocument();
            mPDFView.Update(Receipt, pageNum);

            // Ends stamp mode only on this standard path; the click path in ProcessInputDown
            // leaves the flag alone.
            mToolManager.IsStampMode = false;

            mToolManager.RaiseAnnotationAddedEvent(Receipt);
            using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
            }
            // Hands control to the annotation edit tool so the fresh stamp can be moved or edited
            // at once.
            mToolManager.CreateTool(pdftron.PDF.Tools.ToolManager.ToolType.e_annot_edit);
        }


        /// <summary>
        /// Persists the receipt stamp's x1 and y2, and the office stamp's text, to Stamp.ini. Any
        /// exception is shown in a message box and logged.
        /// </summary>
        public void SaveStandardReceiptStamp()
        {
            try
            {
                Annot eAnnot = ToolManager.GetReceiptStampAnnotation();
                if (eAnnot != null)
                {
                    Rect eRect = eAnnot.GetRect();
                    double dX = eRect.x1;
                    double dY = eRect.y2;
                    if (!string.IsNullOrEmpty(officeName))
                        dY = dY + 17;
                    RARuntime.Instance.RAPutProfile("Posteingang", "Position", dX.ToString() + ";" + dY.ToString(), Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));

                }
                else
                {
                    this.ToolManager.WriteLogFile("SaveStandardReceiptStamp: ReceiptStampAnnotation does not exist");
                }

                Annot oAnnot = ToolManager.GetOfficeStampAnnotation();
                if (oAnnot != null)
                {
                    // Whatever text the user typed into the office stamp becomes the default
                    // office name for the next tool instance.
                    RARuntime.Instance.RAPutProfile("Allgemein", "Kanzleiname", oAnnot.GetContents(), Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Benutzer", "Stamp.ini"));

                }
                else
                {
                    this.ToolManager.WriteLogFile("SaveStandardReceiptStamp: ReceiptStampAnnotation does not exist");
                }


            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                this.ToolManager.WriteLogFile("Error-SaveStandardReceiptStamp: " + ex.ToString());
            }

        }

        /// <summary>
        /// Places the office stamp, if present, with its top-left at the converted cursor point,
        /// then the receipt stamp 17 lower. Without an office stamp, the receipt goes straight to
        /// the cursor. A point outside any page (page number 0) moves nothing.
        /// </summary>
        public void MoveReceiptStampToCursorPosition(double x, double y)
        {
            int iAddY = 0;
            int iPageNum = mPDFView.GetPageNumberFromScreenPt(x, y);
            Annot cOfficeAnnot = mToolManager.GetOfficeStampAnnotation();
            if (cOfficeAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    Rect OfficeRect = new Rect(xConv, yConv, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT);
                    cOfficeAnnot.SetRect(OfficeRect);
                    mPDFView.Update(cOfficeAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cOfficeAnnot);
                    // Only set once the office stamp has really moved, so a missing office stamp
                    // leaves no gap above the receipt.
                    iAddY = STAMP_HEIGHT - 2;
                }
            }

            Annot cReceiptAnnot = mToolManager.GetReceiptStampAnnotation();
            if (cReceiptAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    // Trace with an office stamp and cursor at page y 700: office 681..700,
                    // receipt 664..683.
                    Rect ReceiptRect = new Rect(xConv, yConv - iAddY, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT - iAddY);
                    cReceiptAnnot.SetRect(ReceiptRect);
                    mPDFView.Update(cReceiptAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cReceiptAnnot);
                }
            }
        }

        /// <summary>
        /// Same stacking as MoveReceiptStampToCursorPosition, extended to the deadline and
        /// resubmission stamps, in the order office, receipt, deadline, resubmission.
        /// </summary>
        public void MoveAllStampsToCursorPosition(double x, double y)
        {
            int iAddY = 0;
            int iPageNum = mPDFView.GetPageNumberFromScreenPt(x, y);
            Annot cOfficeAnnot = mToolManager.GetOfficeStampAnnotation();
            if (cOfficeAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    Rect OfficeRect = new Rect(xConv, yConv, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT);
                    cOfficeAnnot.SetRect(OfficeRect);
                    mPDFView.Update(cOfficeAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cOfficeAnnot);
                    iAddY = STAMP_HEIGHT - 2;
                }
            }

            Annot cReceiptAnnot = mToolManager.GetReceiptStampAnnotation();
            if (cReceiptAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    Rect ReceiptRect = new Rect(xConv, yConv - iAddY, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT - iAddY);
                    cReceiptAnnot.SetRect(ReceiptRect);
                    mPDFView.Update(cReceiptAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cReceiptAnnot);
                    // The offset grows only for stamps that exist, so absent stamps collapse the
                    // stack instead of leaving holes. Each moved stamp adds 17: 0, 17, 34, 51 when
                    // all four exist.
                    iAddY += STAMP_HEIGHT - 2;
                }
            }

            Annot cDeadlineAnnot = mToolManager.GetDeadlineStampAnnotation();
            if (cDeadlineAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    Rect ReceiptRect = new Rect(xConv, yConv - iAddY, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT - iAddY);
                    cDeadlineAnnot.SetRect(ReceiptRect);
                    mPDFView.Update(cDeadlineAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cDeadlineAnnot);
                    iAddY += STAMP_HEIGHT - 2;
                }
            }

            Annot cResubmissionAnnot = mToolManager.GetResubmissionStampAnnotation();
            if (cResubmissionAnnot != null)
            {
                if (iPageNum > 0)
                {
                    double xConv = x;
                    double yConv = y;
                    mPDFView.ConvScreenPtToPagePt(ref xConv, ref yConv, iPageNum);
                    Rect ReceiptRect = new Rect(xConv, yConv - iAddY, xConv + STAMP_WIDTH, yConv - STAMP_HEIGHT - iAddY);
                    cResubmissionAnnot.SetRect(ReceiptRect);
                    mPDFView.Update(cResubmissionAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cResubmissionAnnot);
                    iAddY += STAMP_HEIGHT - 2;
                }
            }
        }

        /// <summary>
        /// Mouse events promoted from a stylus are ignored, so a pen tap is handled once, through
        /// StylusDownHandler.
        /// </summary>
        internal override void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e)
        {
            if (e.StylusDevice != null)
            {
                return;
            }

            ProcessInputDown(e);
        }

        /// <summary>
        /// Creates a borderless red receipt stamp with its top-left at the tapped page point. It
        /// does not add the office stamp. A tap outside any page creates nothing.
        /// </summary>
        private void ProcessInputDown(InputEventArgs e)
        {
            Point pt = GetPosition(e, mPDFView);
            int pageNum = mPDFView.GetPageNumberFromScreenPt(pt.X, pt.Y);
            if (pageNum > 0)
            {
                double x = pt.X;
                double y = pt.Y;
                mPDFView.ConvScreenPtToPagePt(ref x, ref y, pageNum);


                PDFDoc doc = mPDFView.GetDoc();
                Page page = doc.GetPage(pageNum);
                // Same 200 by 19 box as the standard stamp, anchored at the click point in page
                // coordinates.
                Rect StampRect = new Rect(x, y, x + STAMP_WIDTH, y - STAMP_HEIGHT);


                FreeText Receipt = FreeText.Create(doc, StampRect);
                Receipt.SetBorderEffectIntensity(CumulativeRotation);
                Receipt.SetContents(RECEIPT_STAMP_TEXT + this.ToolManager.ReceiptDate);


                // Initialize annotation style
                Receipt.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 0, 0, 0));
                Receipt.SetTextColor(new ColorPt(255, 0, 0), 3);
                Receipt.SetFontSize(14);
                Receipt.SetCustomData("SELVOLIO-ID", "SELVOLIO_EINGANGSSTEMPEL");
                page.AnnotPushBack(Receipt);
                Receipt.RefreshAppearance();

                mToolManager.SaveCurrentDocument();
                mPDFView.Update(Receipt, pageNum);

                mToolManager.RaiseAnnotationAddedEvent(Receipt);
                using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
                {
                    Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
                }
                mToolManager.CreateTool(pdftron.PDF.Tools.ToolManager.ToolType.e_annot_edit);
            }
            // Runs whether or not a stamp was created, including after the switch to the edit tool
            // above.
            EndCurrentTool(ToolManager.ToolType.e_pan);
        }

        /// <summary>
        /// Marks the event handled after creating the stamp so it is not processed again further
        /// up.
        /// </summary>
        internal override void StylusDownHandler(object sender, StylusDownEventArgs e)
        {
            base.StylusDownHandler(sender, e);
            ProcessInputDown(e);
            e.Handled = true;
        }
    }
}
