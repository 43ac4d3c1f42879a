using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Controls.Preview
{
   /// <summary>
   /// Save current Zoomfactor of PictureBox. 
   /// So you can restore the same preferences next time you show it.
   /// </summary>
   [Serializable]
   public class PreviewControlSettings_Image
   {
      #region Constructor

      public PreviewControlSettings_Image() : base()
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
      /// Returns null unless the object is a PictureBoxEx. A plain PictureBox does not match.
      /// </summary>
      public static PreviewControlSettings_Image GetFromControl(object imageViewCtrlObject)
      {
         PreviewControlSettings_Image settingsImage = null;
         PictureBoxEx pictureBox = imageViewCtrlObject as PictureBoxEx;
         if (pictureBox != null)
         {
            settingsImage = new PreviewControlSettings_Image();
            // Copies the control's current ZoomFactor, so a later restore shows the same scale.
            settingsImage.Zoomfactor = pictureBox.ZoomFactor;
         }

         return settingsImage;
      }
   }
}
