/*
 * Message box settings that extend UltraMessageBoxInfo with an optional check box. They cover
 * whether it is shown, its text and state, and optional mappings from the checked or unchecked
 * state to a dialog result, an OK button text and an OK button image. The class only stores these
 * values; nothing here acts on them. Besides pass-through constructors, it offers one that copies
 * appearance and message settings from an existing UltraMessageBoxInfo, leaving all check-box
 * settings at their defaults.
 */
using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.UltraMessageBox;
using System;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core.UI
{
    internal class UltraMessageBoxInfoEx : UltraMessageBoxInfo
    {
        private bool _showCheckBox = false;
        private string _checkBoxText = "";
        /// <summary>
        /// Check state of the box; starts unchecked.
        /// </summary>
        private CheckState _checkBoxCheckState = CheckState.Unchecked;

        /// <summary>
        /// When true, the two DialogResult fields below choose the result by check state: OK when
        /// checked and Cancel when unchecked, by default.
        /// </summary>
        private bool _checkBoxAffectDialogResult = false;

        private DialogResult _checkBoxDialogResult_Checked = DialogResult.OK;
        private DialogResult _checkBoxDialogResult_UnChecked = DialogResult.Cancel;

        /// <summary>
        /// When true, the two texts below choose the OK button text by check state; both start
        /// empty.
        /// </summary>
        private bool _checkBoxAffectOKButtonText = false;

        private string _checkBoxOKButtonText_Checked = "";
        private string _checkBoxOKButtonText_UnChecked = "";

        /// <summary>
        /// When true, the two images below choose the OK button image by check state; both start
        /// null.
        /// </summary>
        private bool _checkBoxAffectOKButtonImage = false;
        private System.Drawing.Image _checkBoxOKButtonImage_Checked = null;
        private System.Drawing.Image _checkBoxOKButtonImage_UnChecked = null;

        public UltraMessageBoxInfoEx() : base()
        {
        }

        /// <summary>
        /// Passes all arguments to the matching base constructor; the check-box settings keep their
        /// field defaults.
        /// </summary>
        public UltraMessageBoxInfoEx(MessageBoxStyle style, IWin32Window owner, string text, string caption, MessageBoxButtons buttons, 
                                     MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton) : base(style, owner, text, caption, buttons, icon, defaultButton, showHelpButton)
        {
    
        }

        public UltraMessageBoxInfoEx(MessageBoxStyle style, IWin32Window owner, string text, string caption, MessageBoxButtons buttons,
                            MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton, HelpInfo helpInfo) : base(style, owner, text, caption, buttons, icon, defaultButton, showHelpButton, helpInfo)
        {
            
        }

        public UltraMessageBoxInfoEx(MessageBoxStyle style, IWin32Window owner, string text, string textFormatted, string header, string headerFormatted, 
                                     string footer, string footerFormatted, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, 
                                     MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton, HelpInfo helpInfo) : base(style, owner, text, textFormatted, header, headerFormatted, footer, footerFormatted, caption, buttons, icon, defaultButton, showHelpButton, helpInfo)
        {
           
        }

        /// <summary>
        /// Copy constructor: starts from the parameterless base and copies the source's settings
        /// one property at a time.
        /// </summary>
        public UltraMessageBoxInfoEx(UltraMessageBoxInfo messageBoxInfo): base()
        {
            this.Appearance = messageBoxInfo.Appearance;

            // Adds each entry of the source's Appearances collection to this one; a null or empty
            // collection is skipped.
            if (messageBoxInfo.Appearances != null && messageBoxInfo.Appearances.Count > 0)
            {
                AppearanceEnumerator enumerator = messageBoxInfo.Appearances.GetEnumerator();

                try
                {
                    while (enumerator.MoveNext())
                    {
                        AppearanceBase appearance = enumerator.Current;
                        this.Appearances.Add(appearance);
                    }
                }
                finally
                {
                    // Disposes the enumerator if it implements IDisposable, as a foreach loop
                    // would.
                    IDisposable disposable = enumerator as IDisposable;
                    if (disposable != null)
                        disposable.Dispose();
                }
            }

            // The check-box properties do not exist on the source type, so they are not copied
            // here.
            this.ButtonAlignment = messageBoxInfo.ButtonAlignment;
            this.ButtonAppearance = messageBoxInfo.ButtonAppearance;
            this.ButtonAreaAppearance = messageBoxInfo.ButtonAreaAppearance;
            this.Buttons = messageBoxInfo.Buttons;
            this.Caption = messageBoxInfo.Caption;
            this.ContentAreaAppearance = messageBoxInfo.ContentAreaAppearance;
            this.DefaultButton = messageBoxInfo.DefaultButton;
            this.EnableSounds = messageBoxInfo.EnableSounds;
            this.Footer = messageBoxInfo.Footer;
            this.FooterAppearance = messageBoxInfo.FooterAppearance;
            this.FooterFormatted = messageBoxInfo.FooterFormatted;
            this.Header = messageBoxInfo.Header;
            this.HeaderAppearance = messageBoxInfo.HeaderAppearance;
            this.HeaderFormatted = messageBoxInfo.HeaderFormatted;
            this.HelpInfo = messageBoxInfo.HelpInfo;
            this.Icon = messageBoxInfo.Icon;
            this.MaximumWidth = messageBoxInfo.MaximumWidth;
            this.MinimumWidth = messageBoxInfo.MinimumWidth;
            this.Owner = messageBoxInfo.Owner;
            this.ShowHelpButton = messageBoxInfo.ShowHelpButton;
            this.Style = messageBoxInfo.Style;
            this.Text = messageBoxInfo.Text;
            this.TextFormatted = messageBoxInfo.TextFormatted;

        }
        
        public CheckState CheckBoxCheckState
        {
            get { return _checkBoxCheckState; }
            set{ _checkBoxCheckState = value; }
        }

        public string CheckBoxText
        {
            get { return _checkBoxText; }
            set { _checkBoxText = value; }
        }

        /// <summary>
        /// Whether a check box is part of the message box; false by default.
        /// </summary>
        public bool ShowCheckBox
        {
            get { return _showCheckBox; }
            set { _showCheckBox = value; }
        }

        /// <summary>
        /// Switches on the result mapping of CheckBoxDialogResult_Checked and
        /// CheckBoxDialogResult_UnChecked.
        /// </summary>
        public bool CheckBoxAffectDialogResult
        {
            get { return _checkBoxAffectDialogResult; }
            set { _checkBoxAffectDialogResult = value; }
        }

        /// <summary>
        /// Dialog result paired with the checked state; defaults to OK.
        /// </summary>
        public DialogResult CheckBoxDialogResult_Checked
        {
            get { return _checkBoxDialogResult_Checked; }
            set { _checkBoxDialogResult_Checked = value; }
        }

        /// <summary>
        /// Dialog result paired with the unchecked state; defaults to Cancel.
        /// </summary>
        public DialogResult CheckBoxDialogResult_UnChecked
        {
            get { return _checkBoxDialogResult_UnChecked; }
            set { _checkBoxDialogResult_UnChecked = value; }
        }

        /// <summary>
        /// Switches on the OK button text mapping of the two properties below.
        /// </summary>
        public bool CheckBoxAffectOKButtonText
        {
            get { return _checkBoxAffectOKButtonText; }
            set { _checkBoxAffectOKButtonText = value; }
        }

        public string CheckBoxOKButtonText_Checked
        {
            get { return _checkBoxOKButtonText_Checked; }
            set { _checkBoxOKButtonText_Checked = value; }
        }

        public string CheckBoxOKButtonText_UnChecked
        {
            get { return _checkBoxOKButtonText_UnChecked; }
            set { _checkBoxOKButtonText_UnChecked = value; }
        }

        /// <summary>
        /// Switches on the OK button image mapping of the two properties below.
        /// </summary>
        public bool CheckBoxAffectOKButtonImage
        {
            get { return _checkBoxAffectOKButtonImage; }
            set { _checkBoxAffectOKButtonImage = value; }
        }

        public System.Drawing.Image CheckBoxOKButtonImage_Checked
        {
            get { return _checkBoxOKButtonImage_Checked; }
            set { _checkBoxOKButtonImage_Checked = value; }
        }

        public System.Drawing.Image CheckBoxOKButtonImage_UnChecked
        {
            get { return _checkBoxOKButtonImage_UnChecked; }
            set { _checkBoxOKButtonImage_UnChecked = value; }
        }
    }

}
