/*
 * A small status window owned by a native window handle and centered over it. Its label text can
 * be read and replaced through StatusText, and ShowMe opens it modally.
 */
using System;
using System.Windows.Controls;
using System.Windows.Interop;
using Selvolio.Office.Controls.Classes;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für StatusWindow.xaml
    /// </summary>
    public partial class StatusWindow
    {
        public string StatusText
        {
            get => StatusLabel.Content.ToString();
            set
            {
                StatusLabel.Content = value;
                // After the content changes, the label is passed to ExtensionMethods.Refresh.
                ExtensionMethods.Refresh(StatusLabel);
            }
        }

        public IntPtr OwnerHwnd;

        public StatusWindow(IntPtr window, string statusText)
        {
            // Runs first here, because StatusLabel must exist before its Content is set below.
            InitializeComponent();
            WindowInteropHelper helper = new WindowInteropHelper(this);
            helper.Owner = window;
            OwnerHwnd = window;
            WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;
            StatusLabel.Content = statusText;
        }

        public void ShowMe()
        {
            // Modal: the call returns only after the window closes.
            ShowDialog();
        }
    }
}
