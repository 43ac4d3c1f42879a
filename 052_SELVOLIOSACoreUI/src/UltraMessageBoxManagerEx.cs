/*
 * Shows an extended message box. The info gets fixed button-area colours, its CRLF breaks are
 * turned into <br/> tags, and a creation filter is built from it. The base manager then shows the
 * box, and the result may be replaced by the checkbox outcome. If anything throws, the method
 * returns the result reached so far, which is DialogResult.None when the failure comes before the
 * box is shown.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinToolbars;
using Infragistics.Win.UltraMessageBox;

namespace SELVOLIO.SA.Core.UI
{
    internal class UltraMessageBoxManagerEx : UltraMessageBoxManager
    {
        #region Constructors
        public UltraMessageBoxManagerEx() : base()
        { }
        public UltraMessageBoxManagerEx(System.ComponentModel.IContainer container)
            : base(container)
        { }
        #endregion Constructors

        public DialogResult ShowMessageBox(UltraMessageBoxInfoEx messageBoxInfoEx)
        {
            DialogResult dr = DialogResult.None;
            try
            {
                // Tag: 2012.03.01, for proper border display
                messageBoxInfoEx.ButtonAreaAppearance.BorderColor3DBase = Color.FromKnownColor(KnownColor.Gray);
                messageBoxInfoEx.ButtonAreaAppearance.BackColor = Color.White;


                // Tag: 2012.04.02
                messageBoxInfoEx.TextFormatted = messageBoxInfoEx.TextFormatted.Replace("\r\n", "<br/>");


                // Tag: 2012.04.03
                this.CreationFilter = 
                    new UltraMessageBoxManagerExCreationFilter(
                        messageBoxInfoEx);
                this.UseAppStyling = false;
                this.UseOsThemes = DefaultableBoolean.False;
                

                // The cast picks the base overload; without it, this call would bind to this same
                // method again.
                dr = this.ShowMessageBox(messageBoxInfoEx as UltraMessageBoxInfo);


                // For example, with the checkbox shown and set to affect the result, a checked box
                // returns CheckBoxDialogResult_Checked whatever button the user pressed.
                if (messageBoxInfoEx.ShowCheckBox && messageBoxInfoEx.CheckBoxAffectDialogResult)
                {
                    if (messageBoxInfoEx.CheckBoxCheckState == CheckState.Checked)
                    {
                        dr = messageBoxInfoEx.CheckBoxDialogResult_Checked;
                    }
                    else
                    {
                        dr = messageBoxInfoEx.CheckBoxDialogResult_UnChecked;
                    }
                }
            }
            catch (Exception e)
            {
                string err = e.Message;
            }
            return dr;
        }//ShowMessageBox
    }
}
