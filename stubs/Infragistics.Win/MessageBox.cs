// Stand-in for Infragistics.Win.UltraMessageBox (Infragistics WinForms, not served here): own code, written from the callers.
// The message box is a plain modal WinForms dialog with the header, the text and one button per result.
using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Infragistics.Win.UltraMessageBox
{
    public enum MessageBoxStyle { Default, Standard, Vista }
    public enum MessageBoxButtonType { OK, Cancel, Abort, Retry, Ignore, Yes, No, Help }

    public class HelpInfo { }

    public class UltraMessageBoxInfo
    {
        public UltraMessageBoxInfo() { }
        public UltraMessageBoxInfo(MessageBoxStyle style, IWin32Window owner, string text, string caption, MessageBoxButtons buttons,
            MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton)
            : this(style, owner, text, caption, buttons, icon, defaultButton, showHelpButton, null) { }
        public UltraMessageBoxInfo(MessageBoxStyle style, IWin32Window owner, string text, string caption, MessageBoxButtons buttons,
            MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton, HelpInfo helpInfo)
            : this(style, owner, text, null, null, null, null, null, caption, buttons, icon, defaultButton, showHelpButton, helpInfo) { }
        public UltraMessageBoxInfo(MessageBoxStyle style, IWin32Window owner, string text, string textFormatted, string header, string headerFormatted,
            string footer, string footerFormatted, string caption, MessageBoxButtons buttons, MessageBoxIcon icon,
            MessageBoxDefaultButton defaultButton, DefaultableBoolean showHelpButton, HelpInfo helpInfo)
        {
            Style = style; Owner = owner; Text = text; TextFormatted = textFormatted; Header = header; HeaderFormatted = headerFormatted;
            Footer = footer; FooterFormatted = footerFormatted; Caption = caption; Buttons = buttons; Icon = icon;
            DefaultButton = defaultButton; ShowHelpButton = showHelpButton; HelpInfo = helpInfo;
        }

        public Appearance Appearance { get; set; } = new Appearance();
        public AppearancesCollection Appearances { get; } = new AppearancesCollection();
        public HAlign ButtonAlignment { get; set; }
        public Appearance ButtonAppearance { get; set; } = new Appearance();
        public Appearance ButtonAreaAppearance { get; set; } = new Appearance();
        public MessageBoxButtons Buttons { get; set; }
        public string Caption { get; set; }
        public Appearance ContentAreaAppearance { get; set; } = new Appearance();
        public MessageBoxDefaultButton DefaultButton { get; set; }
        public DefaultableBoolean EnableSounds { get; set; }
        public string Footer { get; set; }
        public Appearance FooterAppearance { get; set; } = new Appearance();
        public string FooterFormatted { get; set; }
        public string Header { get; set; }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public string HeaderFormatted { get; set; }
        public HelpInfo HelpInfo { get; set; }
        public MessageBoxIcon Icon { get; set; }
        public int MaximumWidth { get; set; }
        public int MinimumWidth { get; set; }
        public IWin32Window Owner { get; set; }
        public DefaultableBoolean ShowHelpButton { get; set; }
        public MessageBoxStyle Style { get; set; }
        public string Text { get; set; }
        public string TextFormatted { get; set; }
    }

    public class UltraMessageBoxManager : Component
    {
        public UltraMessageBoxManager() { }
        public UltraMessageBoxManager(IContainer container) { container?.Add(this); }

        public IUIElementCreationFilter CreationFilter { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }

        /// <summary>Shows the message modally and returns the button the user chose.</summary>
        public DialogResult ShowMessageBox(UltraMessageBoxInfo info)
        {
            using (var form = new Form())
            {
                form.Text = info.Caption ?? "";
                form.FormBorderStyle = FormBorderStyle.FixedDialog;
                form.MinimizeBox = form.MaximizeBox = false;
                form.ShowInTaskbar = false;
                form.StartPosition = info.Owner != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen;
                // Only MinimumWidth sets the width here. MaximumWidth, Style, Footer,
                // FooterFormatted, EnableSounds, Appearances, ShowHelpButton and HelpInfo are
                // stored but never read. So this stub never shows a footer or a Help button, while
                // the Infragistics box can show both.
                form.Width = Math.Max(360, info.MinimumWidth);
                var box = new MessageBoxControl { Dock = DockStyle.Fill };
                string header = PlainText(info.HeaderFormatted) ?? info.Header;
                string text = PlainText(info.TextFormatted) ?? info.Text;
                var label = new Label { Dock = DockStyle.Fill, Text = text ?? "", Padding = new Padding(10) };
                box.Controls.Add(label);
                if (!string.IsNullOrEmpty(header))
                    box.Controls.Add(new Label { Dock = DockStyle.Top, Text = header, Height = 28, Padding = new Padding(10, 6, 10, 0),
                        Font = new Font(form.Font, FontStyle.Bold), BackColor = info.HeaderAppearance.BackColor.IsEmpty ? SystemColors.Control : info.HeaderAppearance.BackColor });
                var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 44, FlowDirection = FlowDirection.RightToLeft, Padding = new Padding(6) };
                form.Controls.Add(box);
                if (!ShowFilterButtons(form, box, buttons, info))
                {
                    DialogResult[] results = ResultsOf(info.Buttons);
                    int defaultIndex = Math.Min((int)info.DefaultButton / 0x100, results.Length - 1);
                    for (int i = results.Length - 1; i >= 0; i--)
                    {
                        var b = new Button { Text = results[i].ToString(), DialogResult = results[i] };
                        buttons.Controls.Add(b);
                        if (i == defaultIndex) form.AcceptButton = b;
                        if (results[i] == DialogResult.Cancel || results.Length == 1) form.CancelButton = b;
                    }
                }
                box.Controls.Add(buttons);
                Size textSize = TextRenderer.MeasureText(text ?? "", form.Font, new Size(form.Width - 40, 0), TextFormatFlags.WordBreak);
                form.ClientSize = new Size(form.ClientSize.Width, Math.Min(600, textSize.Height + 110));
                form.Shown += (s, e) => (form.AcceptButton as Control)?.Focus();
                DialogResult result = form.ShowDialog(info.Owner);
                return result;
            }
        }

        /// <summary>
        /// Lets the creation filter fill the button area, as the callers' filters do, and shows the elements it made:
        /// a ButtonUIElement as a Button that runs the element's click, a CheckBoxUIElement as a CheckBox.
        /// False when there is no filter or it made no buttons.
        /// </summary>
        private bool ShowFilterButtons(Form form, MessageBoxControl box, FlowLayoutPanel panel, UltraMessageBoxInfo info)
        {
            if (CreationFilter == null) return false;
            var root = new MessageBoxUIElement(box) { Rect = new Rectangle(Point.Empty, form.ClientSize) };
            var icon = new ImageAndFormattedTextUIElementEx(root);
            var area = new ButtonAreaUIElement(root) { Rect = new Rectangle(0, 0, form.ClientSize.Width - 12, 32) };
            root.ChildElements.Add(icon);
            root.ChildElements.Add(area);
            CreationFilter.AfterCreateChildElements(root);
            CreationFilter.AfterCreateChildElements(icon);
            CreationFilter.AfterCreateChildElements(area);
            foreach (UIElement child in area.ChildElements.ToArray()) CreationFilter.AfterCreateChildElements(child);
            if (!area.ChildElements.OfType<ButtonUIElement>().Any()) return false;

            if (icon.Image is Image image)
                box.Controls.Add(new PictureBox { Dock = DockStyle.Left, Width = image.Width + 16, Image = image, SizeMode = PictureBoxSizeMode.CenterImage });
            foreach (UIElement element in area.ChildElements.ToArray().Reverse())
            {
                if (element is ButtonUIElement be)
                {
                    var b = new Button { Text = be.Text ?? "", Image = be.Appearance?.Image as Image, Size = new Size(Math.Max(80, be.Rect.Width), 32),
                        TextImageRelation = TextImageRelation.ImageBeforeText };
                    b.Click += (s, e) => be.PerformClick();
                    panel.Controls.Add(b);
                    if (be.IsDefaultButton) form.AcceptButton = b;
                }
                else if (element is CheckBoxUIElement ce)
                {
                    var c = new CheckBox { Text = ce.Text ?? "", CheckState = ce.CheckState, AutoSize = true, Margin = new Padding(6, 8, 24, 0) };
                    c.CheckedChanged += (s, e) => ce.CheckState = c.CheckState;
                    panel.Controls.Add(c);
                }
            }
            return true;
        }

        private static DialogResult[] ResultsOf(MessageBoxButtons buttons)
        {
            switch (buttons)
            {
                case MessageBoxButtons.OKCancel: return new[] { DialogResult.OK, DialogResult.Cancel };
                case MessageBoxButtons.AbortRetryIgnore: return new[] { DialogResult.Abort, DialogResult.Retry, DialogResult.Ignore };
                case MessageBoxButtons.YesNoCancel: return new[] { DialogResult.Yes, DialogResult.No, DialogResult.Cancel };
                case MessageBoxButtons.YesNo: return new[] { DialogResult.Yes, DialogResult.No };
                case MessageBoxButtons.RetryCancel: return new[] { DialogResult.Retry, DialogResult.Cancel };
                default: return new[] { DialogResult.OK };
            }
        }

        private static string PlainText(string formatted)
        {
            if (string.IsNullOrEmpty(formatted)) return null;
            string text = Regex.Replace(formatted, "<br ?/?>", Environment.NewLine, RegexOptions.IgnoreCase);
            return System.Net.WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""));
        }
    }

    /// <summary>The control that holds a message box's content.</summary>
    public class MessageBoxControl : Panel { }

    public class MessageBoxUIElement : UIElement
    {
        public MessageBoxUIElement(UIElement parent) : base(parent) { }
        internal MessageBoxUIElement(MessageBoxControl control) : base(control, null) { }
    }

    public class ButtonAreaUIElement : UIElement
    {
        public ButtonAreaUIElement(UIElement parent) : base(parent) { }
    }
}
