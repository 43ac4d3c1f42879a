/*
 * Connects callers that hold the PDF viewer and document only as object references to the PDFNet
 * view control API. Each method casts its arguments with as and does nothing when a cast gives
 * null. CreateViewCtrlExObject builds the derived control, and SetViewCtrlExProperties lays it out
 * and initializes it. A document is then attached with SetViewCtrlDoc and tuned with
 * SetPagePresentationMode and SetViewCtrlSettings. CloseView releases it later.
 */
namespace SELVOLIO.SA.Controls
{
    using System.Drawing;
    using System.Windows.Forms;

    using pdftron.PDF;

    using SELVOLIO.SA.Controls.Preview;

    internal class PDFTronViewCtrlHelper
    {
        #region Public

        public static void CloseView(object pdfViewCtrlObject)
        {
            PDFTron_CloseView(pdfViewCtrlObject);
        }

        /// <summary>
        /// Constructing the first instance runs the derived type's static constructor, which
        /// initializes PDFNet.
        /// </summary>
        public static object CreateViewCtrlExObject()
        { 
            return new PDFTron_PDFViewCtrlEx();
        }
        
        /// <summary>
        /// Returns 0.0 when the argument is not a PDFViewCtrl.
        /// </summary>
        public static double GetZoomfactor(object pdfViewCtrlObject)
        {
            var viewCtrlEx = pdfViewCtrlObject as PDFViewCtrl;
            if (null != viewCtrlEx)
            {
                double zoomFactor = viewCtrlEx.GetZoom();
                return zoomFactor;
            }
            else
                return 0.0;
        }

        public static void SetPagePresentationMode(object pdfViewCtrlObject, object pdfDocObject)
        {
            var viewCtrlEx = pdfViewCtrlObject as PDFViewCtrl;
            var pdfDoc = pdfDocObject as PDFDoc;
            if (null != pdfDoc && null != viewCtrlEx)
            {
                // Single-page mode is forced only above 2000 pages. A 2000-page document keeps
                // whatever mode is already set, which after InitializeInternal is single
                // continuous.
                if (pdfDoc.GetPageCount() > 2000)
                {// handling for page presentationmode and the time to preview ONLY when a document has more than 2000 pages
                    //    --> (defaults to "page by page" [= continuous pages unnecessary] <<< concerning the time it takes to preview documents)
                    viewCtrlEx.SetPagePresentationMode(PDFViewCtrl.PagePresentationMode.e_single_page);
                }
            }
        }

        public static void SetViewCtrlDoc(object pdfViewCtrlObject, object pdfDocObject)
        {
            var viewCtrlEx = pdfViewCtrlObject as PDFViewCtrl;
            var pdfDoc = pdfDocObject as PDFDoc;
            if ((null != pdfDoc) && (null != viewCtrlEx))
            {
                viewCtrlEx.SetDoc(pdfDoc);
            }
        }

        public static void SetViewCtrlExProperties(object pdfViewCtrlExObject)
        {
            var viewCtrlEx = pdfViewCtrlExObject as PDFTron_PDFViewCtrlEx;
            if (null != viewCtrlEx)
            {
                // Layout is suspended while the properties change and resumed with an immediate
                // layout pass.
                viewCtrlEx.SuspendLayout();
                viewCtrlEx.InitializeInternal();
                viewCtrlEx.BackColor = System.Drawing.Color.Gray;
                // This comes after InitializeInternal, whose InitializeProperties sets a white
                // background, so gray is the colour that remains.
                viewCtrlEx.SetBackgroundColor(System.Drawing.Color.Gray);
                viewCtrlEx.Dock = System.Windows.Forms.DockStyle.Fill;
                viewCtrlEx.Location = new System.Drawing.Point(3, 3);
                viewCtrlEx.Name = "pdfViewCtrl1";
                viewCtrlEx.Size = new System.Drawing.Size(283, 317);
                viewCtrlEx.TabIndex = 0;
                viewCtrlEx.TabStop = false;
                viewCtrlEx.Text = "pdfViewCtrl1";
                viewCtrlEx.ResumeLayout(true);
            }
        }

        public static void SetViewCtrlSettings(object pdfViewCtrlObject, PreviewControlSettings_PDF settings)
        {
            var viewCtrlEx = pdfViewCtrlObject as PDFViewCtrl;
            if ((null != viewCtrlEx) && (null != settings))
            {
                // ViewMode is cast straight to the PDFNet enum, so its numeric values must match
                // PageViewMode.
                viewCtrlEx.SetPageViewMode((PDFViewCtrl.PageViewMode)settings.ViewMode);
                viewCtrlEx.SetZoom(settings.Zoomfactor);
                // Scrolls back to the top after the view mode and zoom change.
                viewCtrlEx.SetVScrollPos(0.0);
            }
        }
        #endregion

        #region Helper

        /// <summary>
        /// Closes the document shown in the control; CloseView calls this.
        /// </summary>
        private static void PDFTron_CloseView(object pdfViewCtrlObject)
        {
            var pdfViewCtrl = pdfViewCtrlObject as PDFViewCtrl;
            if (null != pdfViewCtrl)
            {
                pdfViewCtrl.CloseDoc();
            }
        }
        #endregion
    }
}
