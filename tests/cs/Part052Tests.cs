/*
 * Tests the program's WinForms and Infragistics helpers: message boxes, the desktop alert, grid
 * selection and saved column widths, the password reveal button, the progress bar, check and
 * option glyphs, selecting combo box items by id, and a flag-enum type editor. Most tests run on
 * their own STA thread through Ui. A test that opens a blocking dialog first arms Later, so that a
 * timer inside the dialog's message loop clicks the newest open form. Protected handlers are
 * called through reflection instead of real input. Each test instance creates its own temporary
 * directory and deletes it in Dispose; the grid test stores its width file there.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinGrid;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Core.UI;
using SELVOLIO.SA.Core.UI.UITypeEditors;
using Xunit;

namespace Tests.Cs
{
    public class Part052Tests : IDisposable
    {
        /// <summary>
        /// The Guid keeps instances apart. The trailing slash lets a test build a path by plain
        /// concatenation, as in _dir + "w.json".
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p052_" + Guid.NewGuid().ToString("N")) + "/";

        public Part052Tests() { Directory.CreateDirectory(_dir); }

        /// <summary>
        /// Any error while deleting is swallowed, so a locked leftover file cannot fail a test that
        /// already passed.
        /// </summary>
        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        /// <summary>Runs the body on its own UI thread, as the program's window thread.</summary>
        private static void Ui(Action body)
        {
            // The error is captured here and rethrown on the test thread. An exception left
            // unhandled on a worker thread would end the test process instead of failing the test.
            Exception error = null;
            var t = new Thread(() => { try { body(); } catch (Exception ex) { error = ex; } });
            // WinForms dialogs and controls need a single-threaded apartment.
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            // If a dialog never closes, the 30-second join makes the test fail instead of blocking
            // the run.
            Assert.True(t.Join(30000), "UI thread hung");
            if (error != null) throw new Exception("UI thread", error);
        }

        /// <summary>After 300 ms, acts on the newest window (a user's click).</summary>
        private static void Later(Action<Form> act)
        {
            // A WinForms timer only ticks through a message loop on the thread that created it. It
            // must therefore be started before the blocking call, and its tick then runs inside
            // that dialog's modal loop.
            var timer = new System.Windows.Forms.Timer { Interval = 300 };
            // The timer is disposed before acting so it fires once. OpenForms keeps forms in
            // opening order, so the last entry is the dialog just shown.
            timer.Tick += (s, e) => { timer.Dispose(); act(Application.OpenForms[Application.OpenForms.Count - 1]); };
            timer.Start();
        }

        /// <summary>
        /// Depth-first: each control comes before its own children, and nested containers are
        /// searched at every level.
        /// </summary>
        private static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

        /// <summary>
        /// OnMouseDown and OnMouseUp are protected, so reflection calls them with a left button,
        /// one click, at point (2,2).
        /// </summary>
        private static void Press(Control c, string method) =>
            typeof(Control).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0) });

        public class Entry { public string Name { get; set; } }

        [Fact]
        public void MessageBoxReturnsTheDefaultButtonAndTheCheckBoxState()
        {
            DialogResult result = DialogResult.None, question = DialogResult.None;
            CheckState cs = CheckState.Unchecked;
            Ui(() =>
            {
                // AcceptButton is the dialog's default button. With OKCancel and Button2 as the
                // default, clicking it gives Cancel.
                Later(f => { All(f).OfType<CheckBox>().Single().Checked = true; f.AcceptButton.PerformClick(); });
                // cs is passed by ref and carries the check box state back to the test.
                result = MsgHelper.ShowMessageBoxEx(null, "Text <b>", "", "Kopf", true, "Merken", ref cs, MessageBoxButtons.OKCancel, MessageBoxDefaultButton.Button2, MessageBoxIcon.Warning);
                // This timer is armed only after the first dialog has returned, so it reaches the
                // yes/no question and not the message box.
                Later(f => f.AcceptButton.PerformClick());
                question = MsgHelper.ShowYesNoQuestion(null, "Weiter?");
            });
            Assert.Equal(DialogResult.Cancel, result);
            Assert.Equal(CheckState.Checked, cs);
            Assert.Equal(DialogResult.No, question);
        }

        [Fact]
        public void CheckBoxDecidesTheResultWhenAskedTo()
        {
            DialogResult result = DialogResult.None;
            CheckState cs = CheckState.Checked;
            Ui(() =>
            {
                Later(f => f.AcceptButton.PerformClick());
                // The box starts checked and the flag after cs is true. The test expects Ignore,
                // the first of the two results, instead of the OK from the clicked button.
                result = MsgHelper.ShowMessageBoxEx(null, "Text", "", "", true, "Immer", ref cs, true, DialogResult.Ignore, DialogResult.Abort,
                    false, "", "", MessageBoxButtons.OK, MessageBoxDefaultButton.Button1, MessageBoxIcon.Information);
            });
            Assert.Equal(DialogResult.Ignore, result);
        }

        [Fact]
        public void DesktopAlertLinkRaisesLinkClickedWithHrefAndData()
        {
            SELVOLIO.SA.Core.UI.LinkClickedEventArgs clicked = null;
            string text = null;
            Ui(() =>
            {
                var alert = new DesktopAlert();
                alert.LinkClicked += (s, e) => clicked = e;
                // A 40-character word is passed so the alert has to break it. The expected text
                // has 29 x, a space, then 11 x.
                alert.ShowInfo("Post", false, "Wort " + new string('x', 40), "akte://1", 4711);
                var window = Application.OpenForms[Application.OpenForms.Count - 1];
                var link = window.Controls.OfType<LinkLabel>().Single();
                text = link.Text;
                // OnLinkClicked is protected, so the click on the first link is raised through
                // reflection. The alert then forwards the href and the data object in its own
                // event arguments.
                typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) });
                // Closing the alert lets the UI thread finish inside the 30-second join.
                window.Close();
            });
            Assert.Equal("akte://1", clicked.HRef);
            Assert.Equal(4711, clicked.Data);
            Assert.Equal("Wort " + new string('x', 29) + " " + new string('x', 11), text);
        }

        [Fact]
        public void GridListSelectsByListObjectAndKeepsOtherWidthKeys()
        {
            string file = _dir + "w.json";
            // missing starts as a non-null value, so the later Null assertion shows that
            // SelectRowByListObject really returned null.
            object active = null, missing = "x";
            int loaded = 0, untouched = 0;
            Ui(() =>
            {
                var list = new List<Entry> { new Entry { Name = "A" }, new Entry { Name = "B" } };
                using (var form = new Form())
                {
                    var grid = new UltraGrid { Dock = DockStyle.Fill };
                    form.Controls.Add(grid);
                    grid.DataSource = list;
                    InfragisticsHelper.UGrid.InitializeUltraGridAsSimpleList(grid, "Name");
                    var band = grid.DisplayLayout.Bands[0];
                    // The work runs in Shown so the grid has a handle and bound rows. Closing the
                    // form ends ShowDialog.
                    form.Shown += (s, e) =>
                    {
                        InfragisticsHelper.UGrid.SelectRowByListObject(grid, list[1], true, true);
                        active = InfragisticsHelper.UGrid.GetActiveListObject(grid, false);
                        // This Entry has the same Name but is a different object. Entry does not
                        // override Equals, and no row is found for it.
                        missing = InfragisticsHelper.UGrid.SelectRowByListObject(grid, new Entry { Name = "B" }, true, true);
                        // The file does not exist yet, so loading leaves the default width. That
                        // width is recorded as untouched and must be non-zero.
                        InfragisticsHelper.UGrid.LoadColumnWidths(band, "k1", file);
                        untouched = band.Columns["Name"].Width;
                        band.Columns["Name"].Width = 77;
                        InfragisticsHelper.UGrid.SaveColumnWidths(band, "k1", file);
                        band.Columns["Name"].Width = 55;
                        // Saving under a second key keeps the k1 entry. The final check finds both
                        // keys in the JSON.
                        InfragisticsHelper.UGrid.SaveColumnWidths(band, "k2", file);
                        InfragisticsHelper.UGrid.LoadColumnWidths(band, "k1", file);
                        loaded = band.Columns["Name"].Width;
                        // A key that is not in the file leaves the width at 77, which is checked
                        // after the dialog closes.
                        InfragisticsHelper.UGrid.LoadColumnWidths(band, "none", file);
                        form.Close();
                    };
                    form.ShowDialog();
                    Assert.Equal(77, band.Columns["Name"].Width);
                }
            });
            Assert.Equal("B", ((Entry)active).Name);
            Assert.Null(missing);
            Assert.NotEqual(0, untouched);
            Assert.Equal(77, loaded);
            string json = File.ReadAllText(file);
            Assert.Contains("k1", json);
            Assert.Contains("k2", json);
        }

        [Fact]
        public void PasswordButtonRevealsOnlyWhilePressed()
        {
            char pressed = 'x', released = 'x';
            int noReveal = -1;
            Ui(() =>
            {
                var editor = new UltraTextEditor { Name = "pw" };
                // With both flags true, a reveal button is added to the editor's right-hand
                // buttons.
                PasswordRevealEditorButton.InitializePasswordTextBox(editor, true, true);
                // The reveal button shows up as a child Button control of the editor.
                var button = editor.Controls.OfType<Button>().Single();
                // While the button is held, PasswordChar is '\0' and the text shows. After release
                // it goes back to '•'.
                Press(button, "OnMouseDown");
                pressed = editor.PasswordChar;
                Press(button, "OnMouseUp");
                released = editor.PasswordChar;
                var plain = new UltraTextEditor();
                // With both flags false, no button is added, but the text is still masked with
                // '•'.
                PasswordRevealEditorButton.InitializePasswordTextBox(plain, false, false);
                noReveal = plain.ButtonsRight.Count;
                Assert.Equal('•', plain.PasswordChar);
                // The button key is the editor's Name followed by "_pwreveal".
                Assert.Equal("pw_pwreveal", editor.ButtonsRight[0].Key);
            });
            Assert.Equal('\0', pressed);
            Assert.Equal('•', released);
            Assert.Equal(0, noReveal);
        }

        [Fact]
        public void ProgressBarTakesValuesAndKeepsThemOnTheSkipMarker()
        {
            var seen = new List<string>();
            Ui(() =>
            {
                using (var form = new Form())
                {
                    var bar = new UltraProgressBarEx();
                    form.Controls.Add(bar);
                    form.Shown += (s, e) =>
                    {
                        var pb = All(bar).OfType<Infragistics.Win.UltraWinProgressBar.UltraProgressBar>().Single();
                        var label = All(bar).OfType<Label>().Single();
                        // After init with 0, 20 and 5, the test reads maximum 20, value 5 and the
                        // label text.
                        bar.ProgressInit(0, 20, 5, "Start", true);
                        seen.Add(pb.Maximum + "/" + pb.Value + "/" + label.Text);
                        bar.ProgressUpdate(12, "Weiter", 0);
                        seen.Add(pb.Value + "/" + label.Text);
                        // These calls pass -1 and null. The test expects the earlier maximum,
                        // value and label to stay, and the 50 does not replace the maximum of 20.
                        bar.ProgressUpdate(-1, null, 0);
                        bar.ProgressInit(-1, 50, -1, null, true);
                        seen.Add(pb.Maximum + "/" + pb.Value + "/" + label.Text);
                        form.Close();
                    };
                    form.ShowDialog();
                }
            });
            Assert.Equal(new[] { "20/5/Start", "12/Weiter", "20/12/Weiter" }, seen);
        }

        /// <summary>
        /// Subclassing gives the test access to the protected GetImage.
        /// </summary>
        private class Settings : CheckBoxGlyphSettings
        {
            public Image Image(CheckState c, VisualState v) => GetImage(c, v);
        }

        [Fact]
        public void EditorsGetGlyphsButtonsAndClampedDates()
        {
            Ui(() =>
            {
                var check = new UltraCheckEditor();
                InfragisticsHelper.UCheckEditor.InitializeCheckBox(check);
                var info = Assert.IsType<CheckBoxImageGlyphInfo>(check.GlyphInfo);
                // The combined image of 90 by 54 pixels holds five by three cells of 18 pixels.
                // The option set's 90 by 36 holds five by two.
                Assert.Equal(new Size(18, 18), info.GlyphSize);
                Assert.Equal(new Size(90, 54), info.CombinedImage.Size);
                var options = new UltraOptionSet();
                InfragisticsHelper.UOptionSet.InitializeOptionSet(options);
                Assert.Equal(new Size(90, 36), ((RadioButtonImageGlyphInfo)options.GlyphInfo).CombinedImage.Size);

                var text = new UltraTextEditor();
                text.ButtonsRight.Add(new EditorButton("k"));
                InfragisticsHelper.UTextEditor.ShowTextBoxRightButton(text, "k", false);
                // A key the editor does not have changes nothing and throws nothing. Only "k" was
                // hidden.
                InfragisticsHelper.UTextEditor.ShowTextBoxRightButton(text, "none", true);
                Assert.False(text.ButtonsRight["k"].Visible);

                var dt = new UltraDateTimeEditor { MinDate = new DateTime(2000, 1, 1), MaxDate = new DateTime(2099, 12, 31) };
                // A date before MinDate is moved up to MinDate. A date inside the range comes back
                // unchanged.
                Assert.Equal(new DateTime(2000, 1, 1), InfragisticsHelper.UDateTimeEditor.AdjustDateTimeForDateTimeEditor(dt, new DateTime(1990, 5, 5)));
                Assert.Equal(new DateTime(2010, 5, 5), InfragisticsHelper.UDateTimeEditor.AdjustDateTimeForDateTimeEditor(dt, new DateTime(2010, 5, 5)));
            });
        }

        [Fact]
        public void GlyphColoursFallBackAndTheTickIsDrawnOnlyWhenChecked()
        {
            // Only the Pressed appearance gets a red ForeColor. The other states fall back to the
            // blue BaseColor.
            var s = new Settings { BaseColor = Color.FromArgb(0, 0, 255) };
            s.CheckedAppearances.GetAppearance(VisualState.Pressed).ForeColor = Color.FromArgb(255, 0, 0);
            var normal = (Bitmap)s.Image(CheckState.Checked, VisualState.Normal);
            var pressedAndOver = (Bitmap)s.Image(CheckState.Checked, VisualState.PressedAndOver);
            var empty = (Bitmap)s.Image(CheckState.Unchecked, VisualState.Normal);
            // The tick of a 13x13 box runs through (6,10); PressedAndOver takes Pressed's colour, the box fill is alpha 16.
            Color tick = normal.GetPixel(6, 10), over = pressedAndOver.GetPixel(6, 10);
            Assert.True(tick.B > 128 && tick.R == 0 && tick.A > 128, tick.ToString());
            Assert.True(over.R > 128 && over.B == 0, over.ToString());
            Assert.Equal(16, empty.GetPixel(6, 10).A);
            // The same Bitmap object comes back on a repeated request, so images are cached per
            // state.
            Assert.Same(normal, s.Image(CheckState.Checked, VisualState.Normal));
            s.Size = new Size(15, 15);
            // Changing Size makes the next request produce a 15-pixel image instead of the cached
            // 13-pixel one.
            Assert.Equal(15, s.Image(CheckState.Checked, VisualState.Normal).Width);
        }

        /// <summary>
        /// A is 3 so an enum value can be matched against the item whose id is 3.
        /// </summary>
        private enum Kind { None = 0, A = 3 }

        [Fact]
        public void ComboBoxValuesAreSelectedById()
        {
            var items = new List<ComboBoxItem> { new ComboBoxItem(1, "Eins"), new ComboBoxItem(3, "Drei") };
            using (var box = new ComboBox())
            {
                Assert.Null(ComboBoxHelper.GetSelectedComboBoxValue<object>(box));
                box.Items.AddRange(items.ToArray());
                ComboBoxHelper.SetSelectedComboBoxValue(box, Kind.A);
                Assert.Equal(3, ComboBoxHelper.GetSelectedComboBoxValue<int>(box));
                // No item has id 99, so the selection stays on the id 3 item.
                ComboBoxHelper.SetSelectedComboBoxValue(box, 99);
                Assert.Same(items[1], box.SelectedItem);
                // The string "1" selects the item with id 1.
                ComboBoxHelper.SetSelectedComboBoxValue(box, "1");
                Assert.Equal(1, ComboBoxHelper.GetSelectedComboBoxValue<int>(box));
                Assert.Same(items[1], ComboBoxHelper.FindComboBoxItem(items, 3));
                Assert.Null(ComboBoxHelper.FindComboBoxItem(items, 2));
                box.Items.Add("fremd");
                // Once a plain string is in the list, the test expects InvalidCastException while
                // items are searched.
                Assert.Throws<InvalidCastException>(() => ComboBoxHelper.SetSelectedComboBoxValue(box, "9"));
            }
        }

        /// <summary>The forms designer's side: the drop-down's last unchecked item is checked.</summary>
        private class Host : ITypeDescriptorContext, IWindowsFormsEditorService
        {
            /// <summary>
            /// Defaults to a Button so that PropertyDescriptor finds its Anchor property.
            /// </summary>
            public object Instance { get; set; } = new Button();
            public PropertyDescriptor PropertyDescriptor => TypeDescriptor.GetProperties(Instance)["Anchor"];
            public IContainer Container => null;
            public bool OnComponentChanging() => true;
            public void OnComponentChanged() { }
            /// <summary>
            /// Only a request for the editor service is answered. Any other type gets null.
            /// </summary>
            public object GetService(Type t) => t == typeof(IWindowsFormsEditorService) ? this : null;
            public void DropDownControl(Control control)
            {
                var list = (CheckedListBox)control;
                // Picks the highest-indexed unchecked item and checks it, standing in for the
                // user's pick.
                list.SetItemChecked(Enumerable.Range(0, list.Items.Count).Last(i => !list.GetItemChecked(i)), true);
            }
            public void CloseDropDown() { }
            public DialogResult ShowDialog(Form dialog) => DialogResult.None;
        }

        [Fact]
        public void FlagEnumEditorCombinesTheCheckedFlags()
        {
            var editor = new FlagEnumUIEditor();
            Assert.Equal(UITypeEditorEditStyle.DropDown, editor.GetEditStyle(null));
            // Items: None, Top, Bottom, Left, Right; with Top set, Right is the last unchecked.
            Assert.Equal(AnchorStyles.Top | AnchorStyles.Right, editor.EditValue(new Host(), new Host(), AnchorStyles.Top));
            // A context without an instance gives null.
            Assert.Null(editor.EditValue(new Host { Instance = null }, new Host(), AnchorStyles.Top));
            // A provider that lacks the editor service also gives null.
            Assert.Null(editor.EditValue(new Host(), new ServiceContainer(), AnchorStyles.Top));
        }

        [Fact]
        public void FlagItemsKnowTheirMembers()
        {
            var six = new FlagCheckedListBoxItem(6, "6");
            // 2 is part of 6 and 1 is not. The test expects IsFlag to be false for 6, a
            // combination of two bits.
            Assert.True(new FlagCheckedListBoxItem(2, "2").IsMemberFlag(six));
            Assert.False(new FlagCheckedListBoxItem(1, "1").IsMemberFlag(six));
            Assert.False(six.IsFlag);
            Assert.Equal("6", six.ToString());
        }
    }
}
