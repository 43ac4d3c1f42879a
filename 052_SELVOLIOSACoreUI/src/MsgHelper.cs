/*
 * Static helpers that show modal Infragistics message boxes with fixed button, icon and
 * default-button combinations, plus a shared DesktopAlert for non-modal notifications. Every
 * convenience overload forwards to one of three full ShowMessageBoxEx overloads. Each of these
 * builds the box settings through GetDefaultUltraMessageBoxInfoEx and may add checkbox-dependent
 * result, OK text and OK image settings. It then shows the box through a new
 * UltraMessageBoxManagerEx and copies the checkbox state back into the caller's ref argument. The
 * returned DialogResult is whatever the manager returns.
 */
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinToolbars;

using System.Windows.Forms;
using SELVOLIO.SA.Core.Common;

namespace SELVOLIO.SA.Core.UI
{
    public class MsgHelper
    {
        /// <summary>
        /// Shared notification instance. The static constructor creates it before any MsgHelper
        /// member is first used, and Slider lets callers replace it.
        /// </summary>
        private static DesktopAlert _slider = null;
        static MsgHelper()
        {
            _slider = new DesktopAlert();
        }

        /// <summary>
        /// Replacing the instance affects every later caller, since all of them read this one
        /// static field.
        /// </summary>
        public static DesktopAlert Slider
        {
            get
            {
                return _slider;
            }
            set
            {
                _slider = value;
            }
        }

        /// <summary>
        /// Passes an empty header title.
        /// </summary>
        public static DialogResult ShowInfoMessageBoxEx(IWin32Window owner, string message)
        {
            return ShowInfoMessageBoxEx(owner, message, "");
        }

        public static DialogResult ShowInfoMessageBoxEx(IWin32Window owner, string message, string headerTitle)
        {
            // The checkbox is hidden here, so this local only satisfies the ref parameter, and the
            // state written back into it is discarded.
            CheckState cs = CheckState.Unchecked;

            // The caption is left empty, so GetDefaultUltraMessageBoxInfoEx substitutes "Hinweis".
            return ShowMessageBoxEx(owner, message, "", headerTitle, false, "", ref cs, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information);
        }

        public static DialogResult ShowErrorMessageBoxEx(IWin32Window owner, string message)
        {
            return ShowErrorMessageBoxEx(owner, message, "");
        }

        public static DialogResult ShowErrorMessageBoxEx(IWin32Window owner, string message, string headerTitle)
        {
            CheckState cs = CheckState.Unchecked;

            // Same as the info box except for the error icon; the empty caption also falls back to
            // "Hinweis".
            return ShowMessageBoxEx(owner, message, "", headerTitle, false, "", ref cs, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Error);
        }

        public static DialogResult ShowYesNoQuestion(IWin32Window owner, string message)
        {
            return ShowYesNoQuestion(owner, message, "");
        }

        public static DialogResult ShowYesNoQuestion(IWin32Window owner, string message, string headerTitle)
        {
            // Button2 makes No the default button, so pressing Enter answers No unless the user
            // picks Yes.
            return ShowMessageBoxEx(owner, message, "", headerTitle, MessageBoxButtons.YesNo, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question);
        }

        /// <summary>
        /// Lets the caller choose which of Yes and No is the default button.
        /// </summary>
        public static DialogResult ShowYesNoQuestion(IWin32Window owner, string message, string headerTitle, System.Windows.Forms.MessageBoxDefaultButton defaultButton)
        {
            return ShowMessageBoxEx(owner, message, "", headerTitle, MessageBoxButtons.YesNo, defaultButton, MessageBoxIcon.Question);
        }

        public static DialogResult ShowOkCancelQuestion(IWin32Window owner, string message)
        {
            return ShowOkCancelQuestion(owner, message, "");
        }

        public static DialogResult ShowOkCancelQuestion(IWin32Window owner, string message, string headerTitle)
        {
            // Button2 makes Cancel the default button here.
            return ShowMessageBoxEx(owner, message, "", headerTitle, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Question);
        }

        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message)
        {
            CheckState cs = CheckState.Unchecked;

            // Bare form: information icon, OK button, default caption and no header title.
            return ShowMessageBoxEx(owner, message, "", "", false, "", ref cs, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information);
        }

        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle)
        {
            CheckState cs = CheckState.Unchecked;

            // A non-empty caption replaces the "Hinweis" fallback.
            return ShowMessageBoxEx(owner, message, caption, headerTitle, false, "", ref cs, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information);
        }

        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            MessageBoxButtons buttons,
            MessageBoxDefaultButton defaultButton,
            MessageBoxIcon messageBoxIcon)
        {
            CheckState cs = CheckState.Unchecked;

            return ShowMessageBoxEx(owner, message, caption, headerTitle, false, "", ref cs, buttons, defaultButton, messageBoxIcon);
        }

        /// <summary>
        /// Shows an optional checkbox with only an OK button; the state the user leaves the
        /// checkbox in is written back to checkBoxCheckState.
        /// </summary>
        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            bool showCheckBox,
            string checkBoxText,
            ref CheckState checkBoxCheckState)
        {
            return ShowMessageBoxEx(owner, message, caption, headerTitle, showCheckBox, checkBoxText, ref checkBoxCheckState, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Base form used by most overloads. It builds the default settings, shows the box modally,
        /// and only then reads the checkbox state back, since the user changes it while the box is
        /// open.
        /// </summary>
        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            bool showCheckBox,
            string checkBoxText,
            ref CheckState checkBoxCheckState,
            MessageBoxButtons buttons,
            MessageBoxDefaultButton defaultButton,
            MessageBoxIcon messageBoxIcon)
        {
            // A new manager is created for each call; MsgHelper keeps no reference to it.
            UltraMessageBoxManagerEx ultraMessageBoxManagerEx = new UltraMessageBoxManagerEx();

            UltraMessageBoxInfoEx ultraMessageBoxInfoEx = GetDefaultUltraMessageBoxInfoEx(owner, message, caption, headerTitle, showCheckBox, checkBoxText, ref checkBoxCheckState, buttons, defaultButton, messageBoxIcon);

            DialogResult dialogResult = ultraMessageBoxManagerEx.ShowMessageBox(ultraMessageBoxInfoEx);
            // After ShowMessageBox returns, the info object holds the checkbox state the user
            // left. Copying it into the ref argument is how callers see that choice.
            checkBoxCheckState = ultraMessageBoxInfoEx.CheckBoxCheckState;

            return dialogResult;
        }

        /// <summary>
        /// Extends the base form with the library's checkbox-dependent options. These control
        /// whether the checkbox state changes the dialog result, and which result applies when
        /// checked or unchecked. They also control whether it changes the OK button text, and which
        /// text applies in each state.
        /// </summary>
        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            bool showCheckBox,
            string checkBoxText,
            ref CheckState checkBoxCheckState,
            bool checkBoxAffectDialogResult,
            DialogResult checkBoxDialogResult_Checked,
            DialogResult checkBoxDialogResult_UnChecked,
            bool checkBoxAffectOKButtonText,
            string checkBoxOKButtonText_Checked,
            string checkBoxOKButtonText_UnChecked,
            MessageBoxButtons buttons,
            MessageBoxDefaultButton defaultButton,
            MessageBoxIcon messageBoxIcon)
        {
            UltraMessageBoxManagerEx ultraMessageBoxManagerEx = new UltraMessageBoxManagerEx();

            // Create the message box info
            UltraMessageBoxInfoEx ultraMessageBoxInfoEx = GetDefaultUltraMessageBoxInfoEx(owner, message, caption, headerTitle, showCheckBox, checkBoxText, ref checkBoxCheckState, buttons, defaultButton, messageBoxIcon);

            // These settings are applied after the defaults, so they add to what
            // GetDefaultUltraMessageBoxInfoEx set without changing any of its values.
            ultraMessageBoxInfoEx.CheckBoxAffectDialogResult = checkBoxAffectDialogResult;
            ultraMessageBoxInfoEx.CheckBoxDialogResult_Checked = checkBoxDialogResult_Checked;
            ultraMessageBoxInfoEx.CheckBoxDialogResult_UnChecked = checkBoxDialogResult_UnChecked;

            ultraMessageBoxInfoEx.CheckBoxAffectOKButtonText = checkBoxAffectOKButtonText;
            ultraMessageBoxInfoEx.CheckBoxOKButtonText_Checked = checkBoxOKButtonText_Checked;
            ultraMessageBoxInfoEx.CheckBoxOKButtonText_UnChecked = checkBoxOKButtonText_UnChecked;

            // Display the message box
            DialogResult dialogResult = ultraMessageBoxManagerEx.ShowMessageBox(ultraMessageBoxInfoEx);
            // Written back after the box closes, as in the base form.
            checkBoxCheckState = ultraMessageBoxInfoEx.CheckBoxCheckState;

            return dialogResult;
        }

        /// <summary>
        /// Same as the previous overload, plus checkbox-dependent OK button images; the checked and
        /// unchecked images are passed straight to the info object.
        /// </summary>
        public static DialogResult ShowMessageBoxEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            bool showCheckBox,
            string checkBoxText,
            ref CheckState checkBoxCheckState,
            bool checkBoxAffectDialogResult,
            DialogResult checkBoxDialogResult_Checked,
            DialogResult checkBoxDialogResult_UnChecked,
            bool checkBoxAffectOKButtonText,
            string checkBoxOKButtonText_Checked,
            string checkBoxOKButtonText_UnChecked,
            bool checkBoxAffectOKButtonImage,
            System.Drawing.Image checkBoxOKButtonImage_Checked,
            System.Drawing.Image checkBoxOKButtonImage_UnChecked,
            MessageBoxButtons buttons,
            MessageBoxDefaultButton defaultButton,
            MessageBoxIcon messageBoxIcon)
        {
            UltraMessageBoxManagerEx ultraMessageBoxManagerEx = new UltraMessageBoxManagerEx();

            // Create the message box info
            UltraMessageBoxInfoEx ultraMessageBoxInfoEx = GetDefaultUltraMessageBoxInfoEx(owner, message, caption, headerTitle, showCheckBox, checkBoxText, ref checkBoxCheckState, buttons, defaultButton, messageBoxIcon);

            ultraMessageBoxInfoEx.CheckBoxAffectDialogResult = checkBoxAffectDialogResult;
            ultraMessageBoxInfoEx.CheckBoxDialogResult_Checked = checkBoxDialogResult_Checked;
            ultraMessageBoxInfoEx.CheckBoxDialogResult_UnChecked = checkBoxDialogResult_UnChecked;

            ultraMessageBoxInfoEx.CheckBoxAffectOKButtonText = checkBoxAffectOKButtonText;
            ultraMessageBoxInfoEx.CheckBoxOKButtonText_Checked = checkBoxOKButtonText_Checked;
            ultraMessageBoxInfoEx.CheckBoxOKButtonText_UnChecked = checkBoxOKButtonText_UnChecked;

            ultraMessageBoxInfoEx.CheckBoxAffectOKButtonImage = checkBoxAffectOKButtonImage;
            ultraMessageBoxInfoEx.CheckBoxOKButtonImage_Checked = checkBoxOKButtonImage_Checked;
            ultraMessageBoxInfoEx.CheckBoxOKButtonImage_UnChecked = checkBoxOKButtonImage_UnChecked;

            // Display the message box
            DialogResult dialogResult = ultraMessageBoxManagerEx.ShowMessageBox(ultraMessageBoxInfoEx);
            checkBoxCheckState = ultraMessageBoxInfoEx.CheckBoxCheckState;

            return dialogResult;
        }

        /// <summary>
        /// Central place for the look shared by all boxes: right-aligned buttons, a light gray
        /// header, and the caption "Hinweis" when the caption is null or empty.
        /// </summary>
        private static UltraMessageBoxInfoEx GetDefaultUltraMessageBoxInfoEx(IWin32Window owner,
            string message,
            string caption,
            string headerTitle,
            bool showCheckBox,
            string checkBoxText,
            ref CheckState checkBoxCheckState,
            MessageBoxButtons buttons,
            MessageBoxDefaultButton defaultButton,
            MessageBoxIcon messageBoxIcon)
        {
            UltraMessageBoxInfoEx ultraMessageBoxInfoEx = new UltraMessageBoxInfoEx();
            ultraMessageBoxInfoEx.ButtonAlignment = HAlign.Right;
            ultraMessageBoxInfoEx.Buttons = buttons;
            ultraMessageBoxInfoEx.Caption = string.IsNullOrEmpty(caption) ? "Hinweis" : caption;
            // The incoming ref value sets the initial checkbox state. The ref is not written here,
            // only by the callers after the box closes.
            ultraMessageBoxInfoEx.CheckBoxCheckState = checkBoxCheckState;
            ultraMessageBoxInfoEx.CheckBoxText = checkBoxText;
            ultraMessageBoxInfoEx.DefaultButton = defaultButton;
            ultraMessageBoxInfoEx.Header = headerTitle;
            ultraMessageBoxInfoEx.HeaderAppearance.BackColor = System.Drawing.Color.LightGray;
            ultraMessageBoxInfoEx.Icon = messageBoxIcon;
            ultraMessageBoxInfoEx.Owner = owner;
            ultraMessageBoxInfoEx.ShowCheckBox = showCheckBox;
            // The message passes through Util.EncodeHtml and is assigned to TextFormatted rather
            // than to plain text.
            ultraMessageBoxInfoEx.TextFormatted = Util.EncodeHtml(message);

            return ultraMessageBoxInfoEx;
        }
    }
}
