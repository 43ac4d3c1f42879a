/*
 * Opens BrowseEAkteFileDialog modally without a case file. ShowDialog blocks until the dialog
 * closes, so a WinForms timer on the dialog's message loop does the checking and closes it. The
 * Controls helper flattens the control tree to find the XPSAbschluss button bar.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using galvolin.ui;
using SELVOLIO.Central.UI.EAFileBrowser;
using Xunit;

namespace Tests.Cs
{
    public class Part032Tests
    {
        [Fact]
        public void DialogWithoutACaseReturnsNoDocuments()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
            using (var dialog = new BrowseEAkteFileDialog(Path.GetTempPath()))
            {
                // The tick fires on the UI thread inside the modal loop, half a second after the
                // dialog is shown.
                var timer = new Timer { Interval = 500 };
                // Stopping the timer first makes the handler run only once.
                timer.Tick += (s, e) => { timer.Stop(); dialog.Close(); };
                timer.Start();
                Assert.Equal(DialogResult.Cancel, dialog.ShowDialog());
                Assert.Empty(dialog.SelectedDMSDocumentInfos);
            }
        }

        [Fact]
        public void OkStaysDisabledUntilADocumentIsSelected()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
            using (var dialog = new BrowseEAkteFileDialog(Path.GetTempPath()))
            {
                bool okEnabled = true;
                DialogResult afterOk = DialogResult.Abort;
                var timer = new Timer { Interval = 500 };
                timer.Tick += (s, e) =>
                {
                    timer.Stop();
                    var buttons = Controls(dialog).OfType<XPSAbschluss>().Single();
                    okEnabled = buttons.Button(XPSAbschluss.btnIds.btnOK).Enabled;
                    // Clicking OK while it is disabled has no effect, so DialogResult stays None.
                    buttons.Button(XPSAbschluss.btnIds.btnOK).PerformClick();
                    afterOk = dialog.DialogResult;
                    // Cancel closes the dialog, which makes ShowDialog return Cancel.
                    buttons.Button(XPSAbschluss.btnIds.btnCancel).PerformClick();
                };
                timer.Start();
                Assert.Equal(DialogResult.Cancel, dialog.ShowDialog());
                Assert.False(okEnabled);
                Assert.Equal(DialogResult.None, afterOk);
            }
        }

        private static IEnumerable<Control> Controls(Control parent)
        {
            // Depth-first: each control comes before its own children, at every level of nesting.
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Controls(c)));
        }
    }
}
