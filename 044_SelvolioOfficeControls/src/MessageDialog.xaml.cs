/*
 * Builds a modal message window over a native owner handle, binding title, text, dialog type and
 * an optional do-not-show-again label through a view model. The shorter constructors chain into
 * the full one, supplying zero size and an empty label id. The static Show opens an ownerless info
 * dialog.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Office.Word.Common;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für MessageDialog.xaml
    /// </summary>
    public partial class MessageDialog
    {
        /// <summary>
        /// Zero height and width leave the size defined in the XAML in place.
        /// </summary>
        public MessageDialog(IntPtr window, DialogType dialogType, string title, string messageText) : this(window, dialogType, title, messageText, 0, 0)
        { }

        public MessageDialog(IntPtr window, DialogType dialogType, string title, string messageText, int height, int width) : this(window, dialogType, title, messageText, height, width, string.Empty)
        { }

        public MessageDialog(IntPtr window, DialogType dialogType, string title, string messageText, int height, int width, string doNotShowAgainTextId)
        {
            var wih = new WindowInteropHelper(this) { Owner = window };
            OwnerHwnd = window;

            // Set before InitializeComponent so bindings find the view model when the XAML loads;
            // the checkbox is visible only for a non-empty label id.
            DataContext = new MessageDialogViewModel
                          {
                              MessageTitle          = title,
                              MessageText           = messageText,
                              MessageDialogType     = dialogType,
                              DoNotShowAgainText    = doNotShowAgainTextId,
                              DoNotShowAgainVisible = !string.IsNullOrEmpty(doNotShowAgainTextId)
                          };

            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            // Both values must be positive to apply; e.g. height 300 with width 0 keeps the
            // default size and leaves the window resizable.
            if (height > 0 && width > 0)
            {
                Height = height;
                Width = width;
                ResizeMode = ResizeMode.NoResize;
            }

            // windowFooter exists only after InitializeComponent, so this relabelling must follow
            // it; OK and Cancel become Ja and Nein without images, and Cancel is made visible.
            if (dialogType == DialogType.ConfirmationMessage)
            {
                windowFooter.ButtonOkText = "Ja";
                windowFooter.ButtonOkImageSource = null;

                windowFooter.ButtonCancelText = "Nein";
                windowFooter.ButtonCancelImageSource = null;
                windowFooter.ButtonCancelVisibility = Visibility.Visible;
            }
        }

        public IntPtr OwnerHwnd;

        /// <summary>Shows an information message without owner window (as the E-Versand window's hints do).</summary>
        public static bool? Show(string messageText, string title)
        {
            // Returns the ShowDialog result: true, false or null.
            return new MessageDialog(IntPtr.Zero, DialogType.Info, title, messageText).ShowDialog();
        }
    }
}
