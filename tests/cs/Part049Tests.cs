/*
 * Tests the preview control and the button bar. WithPreview hosts PreviewControl in a real form on
 * an STA thread with a message loop. PreviewFile is then called with different files to check
 * which view control becomes current, how encrypted PDFs get their password through the
 * RequestPassword event or the built-in panel, and how per-view zoom settings round-trip through
 * XmlSerializer. The UltraButtonBar tests need no form: they check item placement in a 500-pixel
 * bar, sub-IDs for repeated IDs, and what the buttons' draw filter paints.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Serialization;
using Infragistics.Win;
using Infragistics.Win.Misc;
using pdftron.PDF;
using pdftron.SDF;
using SELVOLIO.SA.Central.Data.PDF;
using SELVOLIO.SA.Controls;
using SELVOLIO.SA.Controls.Preview;
using Xunit;

namespace Tests.Cs
{
    public class Part049Tests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p049_" + Guid.NewGuid().ToString("N")) + "/";

        public Part049Tests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        /// <summary>Runs the body with a shown PreviewControl on its own UI thread, as the program's window thread.</summary>
        private static void WithPreview(Action<PreviewControl> body)
        {
            // Written on the UI thread and read here only after Join returns, so the value seen is
            // the one the UI thread left.
            Exception error = null;
            var t = new Thread(() =>
            {
                try
                {
                    using (var form = new Form { Size = new Size(400, 500) })
                    {
                        var pc = new PreviewControl { Dock = DockStyle.Fill };
                        form.Controls.Add(pc);
                        // The body runs from Shown, so the control has a window handle and is
                        // visible. Its failure is recorded, and the form is closed in either case,
                        // which ends Application.Run and lets the thread finish.
                        form.Shown += (s, e) => { try { body(pc); } catch (Exception ex) { error = ex; } form.Close(); };
                        Application.Run(form);
                    }
                }
                catch (Exception ex) { error = ex; }
            });
            t.SetApartmentState(ApartmentState.STA);
            t.Start();
            // A body that waits on a modal dialog or never returns would hang the thread; the
            // 30-second limit turns that into a failed test.
            Assert.True(t.Join(30000), "UI thread hung");
            // The UI thread's exception becomes the inner exception, so its stack trace shows in
            // the test failure.
            if (error != null) throw new Exception("UI thread", error);
        }

        private string Pdf(string name, string password = null)
        {
            var d = new PdfSharp.Pdf.PdfDocument();
            d.AddPage();
            d.AddPage();
            d.Save(_dir + name);
            // Without a password, the plain two-page PDFsharp file is returned. With one, PDFNet
            // reopens it and saves a protected copy under a locked_ prefix, leaving the plain file
            // in place.
            if (password == null) return _dir + name;
            var doc = new PDFDoc(_dir + name);
            var handler = new StdSecurityHandler();
            handler.ChangeUserPassword(password);
            doc.SetSecurityHandler(handler);
            doc.Save(_dir + "locked_" + name, SDFDoc.SaveOptions.e_remove_unused);
            doc.Close();
            return _dir + "locked_" + name;
        }

        private static bool PanelShown(PreviewControl pc) => pc.Controls["pnlDocumentPassword"].Visible;

        [Fact]
        public void PreviewPicksTheViewByExtension()
        {
            File.WriteAllText(_dir + "a.rtf", @"{\rtf1\ansi Hallo {\b Welt}}");
            using (var bmp = new Bitmap(20, 40)) bmp.Save(_dir + "a.PNG", ImageFormat.Png);
            File.WriteAllText(_dir + "a.dat", "1234");
            string pdf = Pdf("a.pdf");
            WithPreview(pc =>
            {
                pc.PreviewFile(pdf);
                Assert.Equal(2, ((PDFViewCtrl)pc.CurrentViewControl).GetPageCount());
                pc.PreviewFile(_dir + "a.rtf");
                Assert.Equal("Hallo Welt", ((RichTextBox)pc.CurrentViewControl).Text.Trim());
                pc.PreviewFile(_dir + "a.PNG");
                var pb = (PictureBoxEx)pc.CurrentViewControl;
                // The 20 by 40 image is fitted to the picture box height, so the zoom is the box
                // height divided by 40.
                Assert.Equal(pb.Height / 40f, pb.ZoomFactor, 3);
                pc.PreviewFile(_dir + "a.dat");
                Assert.StartsWith("a.dat", pc.CurrentViewControl.Text);
                // A file of unknown type gets a text view that names the file and its size; "1234"
                // is four bytes.
                Assert.Contains("4 Bytes", pc.CurrentViewControl.Text);
                Assert.False(pc.GetViewControl(ViewControlType.RTF).Visible);
                pc.PreviewFile("");
                Assert.Null(pc.CurrentViewControl);
                Assert.False(pc.GetViewControl(ViewControlType.Unknown).Visible);
            });
        }

        [Fact]
        public void EncryptedPdfAsksThroughTheEventOrThePanel()
        {
            string locked = Pdf("l.pdf", "geheim");
            WithPreview(pc =>
            {
                RequestPasswordEventArgs asked = null;
                EventHandler<RequestPasswordEventArgs> handler = (s, e) => asked = e;
                pc.RequestPassword += handler;
                pc.PreviewFile(locked);
                Assert.Equal(locked, asked.File);
                Assert.True(PanelShown(pc));
                // An unhandled request shows the panel and opens nothing until the password is
                // confirmed with the OK button.
                Assert.Null(pc.CurrentViewControl);
                pc.Controls["pnlDocumentPassword"].Controls["txtPassword"].Text = "geheim";
                ((UltraButton)pc.Controls["pnlDocumentPassword"].Controls["cmdPWOK"]).PerformClick();
                Assert.False(PanelShown(pc));
                Assert.Equal(2, ((PDFViewCtrl)pc.CurrentViewControl).GetPageCount());

                pc.RequestPassword -= handler;
                // A handler that sets Handled and supplies the password lets the PDF open
                // directly, without the panel.
                pc.RequestPassword += (s, e) => { e.Handled = true; e.Password = "geheim"; };
                pc.PreviewFile(locked);
                Assert.False(PanelShown(pc));
                Assert.IsAssignableFrom<PDFViewCtrl>(pc.CurrentViewControl);
            });
        }

        [Fact]
        public void WrongPasswordFromTheCallerGivesASecondChance()
        {
            string locked = Pdf("w.pdf", "geheim");
            WithPreview(pc =>
            {
                bool asked = false;
                pc.RequestPassword += (s, e) => asked = true;
                pc.PreviewFile(locked, "falsch");
                // A password passed by the caller skips the event. When it is wrong, the panel
                // appears with a message and the wrong password prefilled, and a second call with
                // the right one opens the file.
                Assert.False(asked);
                Assert.True(PanelShown(pc));
                Assert.StartsWith("Das übergebene Kennwort", pc.Controls["pnlDocumentPassword"].Controls["lblMessage"].Text);
                Assert.Equal("falsch", pc.Controls["pnlDocumentPassword"].Controls["txtPassword"].Text);
                pc.PreviewFile(locked, "geheim");
                Assert.False(PanelShown(pc));
                Assert.IsAssignableFrom<PDFViewCtrl>(pc.CurrentViewControl);
            });
        }

        [Fact]
        public void SettingsAreTakenFromTheViewsAndRestoredThroughXml()
        {
            string pdf = Pdf("s.pdf");
            File.WriteAllText(_dir + "s.rtf", @"{\rtf1\ansi x}");
            var serializer = new XmlSerializer(typeof(PreviewControl.PreviewControlSettings));
            var xml = new StringWriter();
            WithPreview(pc =>
            {
                pc.PreviewFile(pdf);
                ((PDFViewCtrl)pc.CurrentViewControl).SetZoom(1.5);
                pc.PreviewFile(_dir + "s.rtf");
                Assert.Equal(1.5, pc.Settings.PDF.Zoomfactor);
                pc.SetViewControlPropertyValue(ViewControlType.RTF, "ZoomFactor", 3.0);
                // The double 3.0 comes back as float 3f, the type of RichTextBox.ZoomFactor. The
                // image view gives the caller's default instead of a value.
                Assert.Equal(3f, pc.GetViewControlPropertyValue(ViewControlType.RTF, "ZoomFactor", null));
                Assert.Equal("dflt", pc.GetViewControlPropertyValue(ViewControlType.Image, "ZoomFactor", "dflt"));
                serializer.Serialize(xml, PreviewControl.PreviewControlSettings.GetFromControl(pc));
            });
            var settings = (PreviewControl.PreviewControlSettings)serializer.Deserialize(new StringReader(xml.ToString()));
            Assert.Equal(3.0, settings.RTF.Zoomfactor);
            // No image was shown in the first run, so the image zoom deserialises as 1.0.
            Assert.Equal(1.0, settings.Image.Zoomfactor);
            WithPreview(pc =>
            {
                // Settings assigned to a fresh control before any preview are applied when a file
                // opens in the matching view: 1.5 for the PDF view, 3 for the RTF view.
                pc.Settings = settings;
                pc.PreviewFile(pdf);
                Assert.Equal(1.5, ((PDFViewCtrl)pc.CurrentViewControl).GetZoom());
                pc.PreviewFile(_dir + "s.rtf");
                Assert.Equal(3f, ((RichTextBox)pc.CurrentViewControl).ZoomFactor);
                // RichTextBox.Clear returns nothing, so InvokeViewControlMethod gives null, and
                // the call empties the view's text.
                Assert.Null(pc.InvokeViewControlMethod(ViewControlType.RTF, "Clear"));
                Assert.Equal("", pc.CurrentViewControl.Text);
            });
        }

        [Fact]
        public void SourceCodeIsReadFromTheUrl()
        {
            File.WriteAllText(_dir + "p.html", "<p>Akte</p>\n");
            Assert.Equal("<p>Akte</p>\n", PreviewControl.GetSourceCode(new Uri(_dir + "p.html").AbsoluteUri));
        }

        [Fact]
        public void ButtonBarStacksItemsFromBothEdgesAndSpringsTheRest()
        {
            var bar = new UltraButtonBar { Size = new Size(500, 40) };
            var ok = bar.CreateItem_Button(UltraButtonBarID.OK, "OK");
            var cancel = bar.CreateItem_Button(UltraButtonBarID.Cancel, "Abbrechen");
            var user = bar.CreateItem_Button(UltraButtonBarID.User, "Extra");
            user.Align = UltraButtonBarAlignment.Left;
            var spring = new UltraButtonBarControl(UltraButtonBarID.None, bar, new Label()) { Align = UltraButtonBarAlignment.Spring };
            foreach (var item in new[] { ok, cancel, user, spring }) bar.Items.Add(item);
            // Each button is 100 wide and sits 2 pixels from the top. OK and Cancel stack from the
            // right edge in the order added (300 and 400), and the left-aligned Extra takes 0. The
            // spring fills the space between, from 100 to 300, with a height of 40 - 2 = 38.
            Assert.Equal(new Point(300, 2), ok.Control.Location);
            Assert.Equal(new Point(400, 2), cancel.Control.Location);
            Assert.Equal(new Point(0, 2), user.Control.Location);
            Assert.Equal(new Rectangle(100, 2, 200, 38), spring.Control.Bounds);
            cancel.Visible = false;
            // Hiding Cancel frees its slot: OK moves to the right edge, and the spring widens to
            // 400 - 100 = 300.
            Assert.Equal(new Point(400, 2), ok.Control.Location);
            Assert.Equal(300, spring.Control.Width);

            UltraButtonBarControl clicked = null;
            bar.ItemClicked += (s, e) => clicked = (UltraButtonBarControl)s;
            ((UltraButton)user.Control).PerformClick();
            Assert.Same(user, clicked);
        }

        [Fact]
        public void ButtonBarItemsGetFreeSubIdsAndOneSpringOnly()
        {
            var bar = new UltraButtonBar();
            bar.Items.Add(bar.CreateItem_Button(UltraButtonBarID.OK, "1"));
            bar.Items.Add(bar.CreateItem_Button(UltraButtonBarID.OK, "2"));
            // The second item with the OK ID gets sub-ID 1, and the indexer takes an ID and a
            // sub-ID; sub-ID 2 does not exist.
            Assert.Equal("2", bar.Items[UltraButtonBarID.OK, 1].Control.Text);
            Assert.Equal(-1, bar.Items.IndexOf(UltraButtonBarID.OK, 2));
            bar.Items.Add(new UltraButtonBarControl(UltraButtonBarID.None, bar, new Label()) { Align = UltraButtonBarAlignment.Spring });
            var second = new UltraButtonBarControl(UltraButtonBarID.User, bar, new Label()) { Align = UltraButtonBarAlignment.Spring };
            // A second spring is refused with an exception, and the non-generic IList rejects
            // anything that is not an item; neither attempt changes the count of three.
            Assert.Equal("Only one item with 'Align'='Spring' allowed", Assert.Throws<Exception>(() => bar.Items.Add(second)).Message);
            Assert.Throws<InvalidCastException>(() => ((System.Collections.IList)bar.Items).Add("x"));
            Assert.Equal(3, bar.Items.Count);
            Assert.Null(bar.CreateDefaultItem(UltraButtonBarControlType.None));
        }

        [Fact]
        public void BarButtonsDrawOnlyTheirInnerBorderAndAStateBackColor()
        {
            var bar = new UltraButtonBar();
            var left = bar.CreateItem_Button(UltraButtonBarID.User, "L");
            left.Align = UltraButtonBarAlignment.Left;
            var right = bar.CreateItem_Button(UltraButtonBarID.OK, "R");
            foreach (var item in new[] { left, right })
            {
                var button = (UltraButton)item.Control;
                using (var bmp = new Bitmap(10, 10))
                using (var g = Graphics.FromImage(bmp))
                {
                    var drawParams = new UIElementDrawParams(new UltraButtonUIElement(button.ControlUIElement) { Rect = new Rectangle(0, 0, 10, 10) }, g);
                    // Only the button's own UI element is filtered, in the back-colour and border
                    // phases; the control element gets no phase.
                    Assert.Equal(DrawPhase.BeforeDrawBackColor | DrawPhase.BeforeDrawBorders, button.DrawFilter.GetPhasesToFilter(ref drawParams));
                    Assert.True(button.DrawFilter.DrawElement(DrawPhase.BeforeDrawBorders, ref drawParams));
                    // Returning true for borders tells Infragistics the filter drew them itself.
                    // Returning false for the back colour lets default drawing go on, with White
                    // set as the colour here.
                    Assert.False(button.DrawFilter.DrawElement(DrawPhase.BeforeDrawBackColor, ref drawParams));
                    Assert.Equal(Color.White, drawParams.AppearanceData.BackColor);
                    bool leftEdge = bmp.GetPixel(0, 5).A != 0, rightEdge = bmp.GetPixel(9, 5).A != 0;
                    Assert.Equal(item == right, leftEdge);
                    // Only the inner edge is painted: the right-aligned button paints its left
                    // edge and the left-aligned one its right edge, the sides facing the middle of
                    // the bar.
                    Assert.Equal(item == left, rightEdge);
                    var other = new UIElementDrawParams(button.ControlUIElement, g);
                    Assert.Equal(DrawPhase.None, button.DrawFilter.GetPhasesToFilter(ref other));
                }
            }
        }
    }
}
