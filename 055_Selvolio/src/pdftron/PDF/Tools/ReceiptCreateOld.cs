/*
 * Places a single red "EINGEGANGEN: " FreeText stamp, tagged with a unique ID, a title and an "ID"
 * custom-data entry, either at a clicked point or at a position kept in Global.ini. It has two
 * storage schemes. EingStempPos is stored in tenths with canvas/page conversions. EingStempPosExt
 * holds raw rectangle coordinates. A nonzero TextRotation switches every placement to a 150 by 150
 * box centred on x and rotates the appearance. Each create path pushes the annotation, saves the
 * document, updates the view, raises the added event and switches to the annotation edit tool.
 */
using System;
using System.IO;
using System.IO.Packaging;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using pdftron.PDF;
using pdftron.PDF.Tools;
using System.Windows.Controls.Primitives;
using pdftron.SDF;
using pdftron.PDF.Annots;

using Selvolio.Shared.Properties;
using galvolin.common.ramain;

namespace pdftron.PDF.Tools
{
	public class ReceiptCreateOld : SimpleShapeCreate
	{
        /// <summary>
        /// Unrotated stamp box: 200 wide, 20 high, top-left at the anchor point.
        /// </summary>
        protected const int PAGE_SPACE_ICON_WIDTH = 200;
        protected const int PAGE_SPACE_ICON_HEIGHT = 20;
        /// <summary>
        /// Rotated stamp box: 150 by 150, centred horizontally on the anchor and hanging down from
        /// it.
        /// </summary>
        protected const int PAGE_SPACE_ICON_WIDTH_ROTATION = 150;
        protected const int PAGE_SPACE_ICON_HEIGHT_ROTATION = 150;
        /// <summary>
        /// Zero selects the unrotated layout. Any other value is passed to RotateAppearance and
        /// SetRotation, and is stored as "Rotation" custom data.
        /// </summary>
        protected int TextRotation;

        protected const String RECEIPT_STAMP_TEXT = "EINGEGANGEN: ";



        public ReceiptCreateOld(PDFViewWPF view, ToolManager manager) : base(view, manager)
		{
            // Cursor bytes come from an embedded resource; the stream is disposed once the Cursor
            // exists.
            using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
            }
        }

        /// <summary>
        /// Skips stylus-promoted mouse events so a pen tap creates only one stamp.
        /// </summary>
        internal override void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e)
		{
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
			e.Handled = true;
		}

        /// <summary>
        /// Creates one stamp at the tapped page point on the tapped page. Taps outside any page
        /// create nothing, but the tool still ends.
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
                Rect StampRect;
                // Rotated trace with x = 300, y = 700: x1 = 300 - 75 = 225, x2 = 375, y from 550
                // to 700.
                if (TextRotation == 0)
                { StampRect = new Rect(x, y, x + PAGE_SPACE_ICON_WIDTH, y - PAGE_SPACE_ICON_HEIGHT); }
                else { StampRect = new Rect(x - (PAGE_SPACE_ICON_WIDTH_ROTATION / 2), y, (x + PAGE_SPACE_ICON_WIDTH_ROTATION) - (PAGE_SPACE_ICON_WIDTH_ROTATION/2), y - PAGE_SPACE_ICON_HEIGHT_ROTATION); }


                FreeText Receipt = FreeText.Create(doc, StampRect);
                Receipt.SetBorderEffectIntensity(CumulativeRotation);
                Receipt.SetContents(RECEIPT_STAMP_TEXT + this.ToolManager.ReceiptDate);


                // Initialize annotation style
                Receipt.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 0, 0, 0));
                Receipt.SetTextColor(new ColorPt(255, 0, 0), 3);
                Receipt.SetFontSize(14);
                // The same marker string is set in three places: unique ID, title and custom data
                // key "ID".
                Receipt.SetUniqueID("SELVOLIO_EINGANGSSTEMPEL");
                Receipt.SetTitle("SELVOLIO_EINGANGSSTEMPEL");
                Receipt.SetCustomData("ID", "SELVOLIO_EINGANGSSTEMPEL");
                if (TextRotation != 0)
                {
                    Receipt.RotateAppearance(TextRotation);
                    // A rotated stamp uses 18 instead of 14 for the font size, set after the
                    // rotation is applied to the appearance.
                    Receipt.SetFontSize(18);
                    Receipt.SetRotation(TextRotation);
                    Receipt.SetCustomData("Rotation", TextRotation.ToString());
                }
              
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
            // Called on every input, including taps that miss a page.
            EndCurrentTool(ToolManager.ToolType.e_pan);
        }


        /// <summary>
        /// Saves the receipt stamp's x1/y2 under E-Akte/EingStempPos in Global.ini. The values are
        /// converted from canvas to page space for page 1 and divided by 10.
        /// CreateStandardReceiptStamp multiplies by 10 and converts back.
        /// </summary>
        public void SaveStandardReceiptStamp()
        {
            int pageNum = 1;

            try
            {
                Annot eAnnot = ToolManager.GetReceiptStampAnnotation();
                if (eAnnot != null)
                { 
                    Rect eRect = eAnnot.GetRect();
                    double dX = eRect.x1;
                    double dY = eRect.y2;

                    mPDFView.ConvCanvasPtToPagePt(ref dX, ref dY, pageNum);

                    // Stored in tenths. For example, a page point of 200, 920 becomes "20;92".
                    dX = (dX / 10);
                    dY = (dY / 10);
                    // The trailing ";1" is written, but the reader uses only the first two fields.
                    RARuntime.Instance.RAPutProfile("E-Akte", "EingStempPos", dX.ToString() + ";" + dY.ToString() + ";1", "Global.ini");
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
        /// Stores the raw rectangle x1/y2 under EingStempPosExt without scaling or conversion;
        /// CreateStandardReceiptStampExt reads it back unchanged.
        /// </summary>
        public void SaveStandardReceiptStampExt()
        {
            try
            {
                Annot eAnnot = ToolManager.GetReceiptStampAnnotation();
                if (eAnnot != null)
                {
                    Rect eRect = eAnnot.GetRect();
                    double dX = eRect.x1;
                    double dY = eRect.y2;

                    RARuntime.Instance.RAPutProfile("E-Akte", "EingStempPosExt", dX.ToString() + ";" + dY.ToString() + ";1", "Global.ini");
                }
                else
                {
                    this.ToolManager.WriteLogFile("SaveStandardReceiptStampExt: ReceiptStampAnnotation does not exist");
                }

            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                this.ToolManager.WriteLogFile("Error-SaveStandardReceiptStampExt: " + ex.ToString());
            }
        }

        /// <summary>
        /// Builds the stamp on page 1 from EingStempPos. It scales by 10 and converts page to
        /// canvas coordinates before building the rectangle. Parse errors are logged and the
        /// defaults 20/92 are kept.
        /// </summary>
        public void CreateStandardReceiptStamp()
        {
            int pageNum = 1;
            double dStampPosX = 20;
            double dStampPosY = 92;

            try
            {
                // With a comma-decimal culture, the default "2;9,2;1" parses to 2 and 9.2, giving
                // 20 and 92, the same as the fallback values.
                string sPos = RARuntime.Instance.RAGetProfile("E-Akte", "EingStempPos", "2;9,2;1", "Global.ini");
                if (!string.IsNullOrEmpty(sPos) && sPos.Split(';').Count() >= 2)
                {
                    dStampPosX = Convert.ToDouble(sPos.Split(';')[0]) * 10;
                    dStampPosY = Convert.ToDouble(sPos.Split(';')[1]) * 10;
                }
            }
            catch (Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardReceiptStamp: " + ex.Message);
            }
            PDFDoc doc = mPDFView.GetDoc();
            Page page = doc.GetPage(pageNum);
            // The conversion runs even when the defaults are used, so both the stored and the
            // fallback positions go through it.
            mPDFView.ConvPagePtToCanvasPt(ref dStampPosX, ref dStampPosY, pageNum);
            Rect StampRect;
            if (TextRotation == 0)
            { StampRect = new Rect(dStampPosX, dStampPosY, dStampPosX + PAGE_SPACE_ICON_WIDTH, dStampPosY - PAGE_SPACE_ICON_HEIGHT); }
            else { StampRect = new Rect(dStampPosX - (PAGE_SPACE_ICON_WIDTH_ROTATION / 2), dStampPosY, (dStampPosX + PAGE_SPACE_ICON_WIDTH_ROTATION) - (PAGE_SPACE_ICON_WIDTH_ROTATION/2), dStampPosY - PAGE_SPACE_ICON_HEIGHT_ROTATION); }


            FreeText Receipt = FreeText.Create(doc, StampRect);
            Receipt.SetBorderEffectIntensity(CumulativeRotation);
            Receipt.SetContents(RECEIPT_STAMP_TEXT + this.ToolManager.ReceiptDate);


            // Initialize annotation style
            Receipt.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 0, 0, 0));
            Receipt.SetTextColor(new ColorPt(255, 0, 0), 3);
            Receipt.SetFontSize(14);
            Receipt.SetUniqueID("SELVOLIO_EINGANGSSTEMPEL");
            Receipt.SetTitle("SELVOLIO_EINGANGSSTEMPEL");
            Receipt.SetCustomData("ID", "SELVOLIO_EINGANGSSTEMPEL");
            if (TextRotation != 0)
            {
                Receipt.RotateAppearance(TextRotation);
                Receipt.SetFontSize(18);
                Receipt.SetRotation(TextRotation);
                Receipt.SetCustomData("Rotation", TextRotation.ToString());
            }

            page.AnnotPushBack(Receipt);
            Receipt.RefreshAppearance();

            mToolManager.SaveCurrentDocument();
            mPDFView.Update(Receipt, pageNum);

            // Only the standard create paths clear stamp mode; the click path does not.
            mToolManager.IsStampMode = false;

            mToolManager.RaiseAnnotationAddedEvent(Receipt);
            using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
            }
            mToolManager.CreateTool(pdftron.PDF.Tools.ToolManager.ToolType.e_annot_edit);
        }

        /// <summary>
        /// Same as CreateStandardReceiptStamp, but it reads EingStempPosExt and uses the numbers
        /// directly as page coordinates, with defaults 380/820.
        /// </summary>
        public void CreateStandardReceiptStampExt()
        {
            int pageNum = 1;
            double dStampPosX = 380;
            double dStampPosY = 820;

            try
            {
                // Only the first two ';' fields are used; the third is ignored.
                string sPos = RARuntime.Instance.RAGetProfile("E-Akte", "EingStempPosExt", "380;820;1", "Global.ini");
                if (!string.IsNullOrEmpty(sPos) && sPos.Split(';').Count() >= 2)
                {
                    dStampPosX = Convert.ToDouble(sPos.Split(';')[0]);
                    dStampPosY = Convert.ToDouble(sPos.Split(';')[1]);
                }
            }
            catch (Exception ex)
            {
                this.ToolManager.WriteLogFile("Error-CreateStandardReceiptStampExt: " + ex.Message);
            }

            PDFDoc doc = mPDFView.GetDoc();
            Page page = doc.GetPage(pageNum);


            Rect StampRect;
            if (TextRotation == 0)
            { StampRect = new Rect(dStampPosX, dStampPosY, dStampPosX + PAGE_SPACE_ICON_WIDTH, dStampPosY - PAGE_SPACE_ICON_HEIGHT); }
            else { StampRect = new Rect(dStampPosX - (PAGE_SPACE_ICON_WIDTH_ROTATION / 2), dStampPosY, (dStampPosX + PAGE_SPACE_ICON_WIDTH_ROTATION) - (PAGE_SPACE_ICON_WIDTH_ROTATION/2), dStampPosY - PAGE_SPACE_ICON_HEIGHT_ROTATION); }


            FreeText Receipt = FreeText.Create(doc, StampRect);
            Receipt.SetBorderEffectIntensity(CumulativeRotation);
            Receipt.SetContents(RECEIPT_STAMP_TEXT + this.ToolManager.ReceiptDate);


            // Initialize annotation style
            Receipt.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, 0, 0, 0));
            Receipt.SetTextColor(new ColorPt(255, 0, 0), 3);
            Receipt.SetFontSize(14);
            Receipt.SetUniqueID("SELVOLIO_EINGANGSSTEMPEL");
            Receipt.SetTitle("SELVOLIO_EINGANGSSTEMPEL");
            Receipt.SetCustomData("ID", "SELVOLIO_EINGANGSSTEMPEL");
            if (TextRotation != 0)
            {
                Receipt.RotateAppearance(TextRotation);
                Receipt.SetFontSize(18);
                Receipt.SetRotation(TextRotation);
                Receipt.SetCustomData("Rotation", TextRotation.ToString());
            }

            page.AnnotPushBack(Receipt);
            Receipt.RefreshAppearance();

            mToolManager.SaveCurrentDocument();
            mPDFView.Update(Receipt, pageNum);

            mToolManager.IsStampMode = false;

            mToolManager.RaiseAnnotationAddedEvent(Receipt);
            using (MemoryStream ms = new MemoryStream(Selvolio.Shared.Properties.Resources.Stamp_cursor))
            {
                Mouse.OverrideCursor = new System.Windows.Input.Cursor(ms);
            }
            mToolManager.CreateTool(pdftron.PDF.Tools.ToolManager.ToolType.e_annot_edit);
        }

        /// <summary>
        /// Moves only the receipt stamp, with its top-left at the cursor. The x and y parameters
        /// are converted in place. The 200 by 20 box is used even when TextRotation is nonzero.
        /// </summary>
        public void MoveReceiptStampToCursorPosition(double x, double y)
        {
           
            Annot cAnnot = mToolManager.GetReceiptStampAnnotation();
            if (cAnnot != null)
            {
                int iPageNum = mPDFView.GetPageNumberFromScreenPt(x, y);
                if (iPageNum > 0)
                {
                    mPDFView.ConvScreenPtToPagePt(ref x, ref y, iPageNum);
                    Rect ReceiptRect = new Rect(x, y, x + PAGE_SPACE_ICON_WIDTH, y - PAGE_SPACE_ICON_HEIGHT);
                    cAnnot.SetRect(ReceiptRect);
                    mPDFView.Update(cAnnot, iPageNum);
                    mToolManager.RaiseAnnotationEditedEvent(cAnnot);
                }
            }
        }
    }
}
