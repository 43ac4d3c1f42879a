using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Controls.Preview
{
   /// <summary>
   /// Save current Zoomfactor of RichTextBox. 
   /// So you can restore the same preferences next time you show it.
   /// </summary>
   [Serializable]
   public class PreviewControlSettings_RTF
   {
      #region Constructor

      public PreviewControlSettings_RTF() : base()
      {
      }

      #endregion

      #region Properties
      private double _zoomfactor = 1.0;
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
      /// Returns null unless the object is a RichTextBox, including derived controls.
      /// </summary>
      public static PreviewControlSettings_RTF GetFromControl(object rtfViewCtrlObject)
      {
         PreviewControlSettings_RTF settingsRTF = null;
         RichTextBox richTextBox = rtfViewCtrlObject as RichTextBox;
         if (richTextBox != null)
         {
            settingsRTF = new PreviewControlSettings_RTF();
            // RichTextBox.ZoomFactor is a float, and it widens to double here without loss. For
            // example, 1.5 stays 1.5.
            settingsRTF.Zoomfactor = richTextBox.ZoomFactor;
         }

         return settingsRTF;
      }
   }
}
