using System;
using System.ComponentModel;
using System.Xml.Serialization;

using pdftron.PDF;

using SELVOLIO.SA.Central.Data.PDF;

namespace SELVOLIO.SA.Controls.Preview
{
   /// <summary>
   /// Save current Zoomfactor and view mode of the PDF viewer control. 
   /// So you can restore the same preferences next time you show it.
   /// </summary>
   [Serializable]
   public class PreviewControlSettings_PDF
   {
      /// <summary>
      /// PDF View Mode
      /// </summary>
      public enum PageViewMode
      {
         /// <summary>
         /// This cast keeps only the number. These values must stay equal to the viewer's own
         /// fit-page, fit-width and zoom modes, or a restored mode changes meaning.
         /// </summary>
         e_fit_page = 0,
         e_fit_width = 1,
         e_zoom = 2,
      }

      #region Constructor

      public PreviewControlSettings_PDF() : base()
      {
      }

      #endregion

      #region Properties

      private PageViewMode _viewMode = PageViewMode.e_zoom;
      /// <summary>
      ///  ViewMode of the PDF viewer.
      /// </summary>
      [XmlIgnoreAttribute]
      public PageViewMode ViewMode
      {
         get { return _viewMode; }
         set { _viewMode = value; }
      }

      /// <summary>
      /// XML stores the mode as its integer through this property because ViewMode is excluded from
      /// XML. For example, fit width is written as 1.
      /// </summary>
      [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
      [XmlElement("ViewMode")]
      public int ViewModeSerialized
      {
         get { return (int)_viewMode; }
         set
         {
            try
            {
               _viewMode = (PageViewMode)value;
            }
            catch
            {
               _viewMode = PageViewMode.e_zoom;
            }
         }
      }
      /// <summary>
      /// The default of 2.0 applies only when no saved or captured value replaces it.
      /// </summary>
      private double _zoomfactor = 2.0;
      /// <summary>
      /// zoom factor
      /// </summary>
      public double Zoomfactor
      {
         get { return _zoomfactor; }
         set { _zoomfactor = value; }
      }
      #endregion

      /// <summary>
      /// Returns null unless the object is a PDFViewCtrl. Otherwise it captures both the page mode
      /// and the zoom at the moment of the call.
      /// </summary>
      public static PreviewControlSettings_PDF GetFromControl(object pdfViewCtrlObject)
      {
         PreviewControlSettings_PDF settingsPDF = null;
         PDFViewCtrl pdfViewCtrl = pdfViewCtrlObject as PDFViewCtrl;
         if (pdfViewCtrl != null)
         {
            settingsPDF = new PreviewControlSettings_PDF();
            settingsPDF.ViewMode = (PreviewControlSettings_PDF.PageViewMode)pdfViewCtrl.GetPageViewMode();
            settingsPDF.Zoomfactor = pdfViewCtrl.GetZoom();
         }

         return settingsPDF;
      }
   }
}
