/*
 * Captures WebBrowser preview preferences in a serializable object so they can be stored and
 * applied again later. GetFromControl takes the view control as an untyped object and returns null
 * for anything that is not a WebBrowser; for a WebBrowser it returns a new settings object.
 */
using System;

namespace SELVOLIO.SA.Controls.Preview
{
   /// <summary>
   /// Save current Zoomfactor of WebBrowser. 
   /// So you can restore the same preferences next time you show it.
   /// </summary>
   [Serializable]
   public class PreviewControlSettings_HTML
   {
      #region Constructor

      public PreviewControlSettings_HTML() : base()
      {
      }

      #endregion

      #region Properties
      /// <summary>
      /// Both permission flags start false, and GetFromControl leaves them at these defaults.
      /// </summary>
      private bool _allowWebBrowserContextMenu = false;
      private bool _allowWebBrowserShortcuts = false;
      private double _zoomfactor = 1.0;

      public bool AllowWebBrowserContextMenu
      {
         get { return _allowWebBrowserContextMenu; }
         set { _allowWebBrowserContextMenu = value; }
      }

      public bool AllowWebBrowserShortcuts
      {
         get { return _allowWebBrowserShortcuts; }
         set { _allowWebBrowserShortcuts = value; }
      }
      /// <summary>
      /// zoom factor
      /// </summary>
      public double Zoomfactor
      {
         get { return _zoomfactor; }
         set { _zoomfactor = value; }
      }
      #endregion

      public static PreviewControlSettings_HTML GetFromControl(object htmlViewCtrlObject)
      {
         PreviewControlSettings_HTML settingsHTML = null;
         System.Windows.Forms.WebBrowser webBrowser = htmlViewCtrlObject as System.Windows.Forms.WebBrowser;
         if (webBrowser != null)
         {
            settingsHTML = new PreviewControlSettings_HTML();
            // The zoom is set to the fixed value 1.0 here rather than read from the browser, so a
            // captured object always reports unscaled zoom.
            settingsHTML.Zoomfactor = 1.0;
         }

         return settingsHTML;
      }
   }
}
