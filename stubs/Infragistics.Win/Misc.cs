// Stand-in for Infragistics.Win.Misc (Infragistics WinForms, not served here): own code, written from the callers.
// Each control is the WinForms control it resembles; appearances and filters keep what callers set.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.Misc
{
    public static class Resources
    {
        public static ResourceCustomizer Customizer { get; } = new ResourceCustomizer();
    }

    public class UltraButton : Button, ISupportInitialize
    {
        private Appearance _appearance = new Appearance();
        public UltraButton()
        {
            ControlUIElement = new UltraButtonControlUIElement(this);
        }
        public new Appearance Appearance
        {
            get => _appearance;
            set { _appearance = value ?? new Appearance(); _appearance.ApplyTo(this, ImageSize); }
        }
        public Size ImageSize { get; set; }
        public UIElementButtonStyle ButtonStyle { get; set; }
        public IUIElementCreationFilter CreationFilter { get; set; }
        public IUIElementDrawFilter DrawFilter { get; set; }
        public UltraButtonControlUIElement ControlUIElement { get; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { _appearance.ApplyTo(this, ImageSize); }
    }

    public class UltraButtonControlUIElement : UIElement
    {
        public UltraButtonControlUIElement(UltraButton button) : base(button, button) { }
    }

    public class UltraButtonUIElement : ButtonUIElement
    {
        public UltraButtonUIElement(UltraButtonControlUIElement parent) : base(parent) { }
    }

    public class UltraLabel : Label, ISupportInitialize
    {
        private Appearance _appearance = new Appearance();
        public new Appearance Appearance
        {
            get => _appearance;
            set { _appearance = value ?? new Appearance(); _appearance.ApplyTo(this, ImageSize); }
        }
        public Size ImageSize { get; set; }
        public bool UseAppStyling { get; set; }
        public bool WrapText { get; set; } = true;
        public void BeginInit() { }
        public void EndInit() { _appearance.ApplyTo(this, ImageSize); }
    }

    public class UltraGroupBox : GroupBox, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A panel whose child controls go into its ClientArea.</summary>
    public class UltraPanel : Panel, ISupportInitialize
    {
        private Appearance _appearance = new Appearance();
        public UltraPanel()
        {
            ClientArea = new Panel { Dock = DockStyle.Fill };
            Controls.Add(ClientArea);
        }
        public Panel ClientArea { get; }
        /// <summary>The client area takes the panel's size at once, also while layout is suspended, so the anchors of what it holds count from that size.</summary>
        protected override void OnClientSizeChanged(EventArgs e)
        {
            ClientArea.Bounds = DisplayRectangle;
            base.OnClientSizeChanged(e);
        }
        public Appearance Appearance
        {
            get => _appearance;
            set { _appearance = value ?? new Appearance(); _appearance.ApplyTo(this, Size.Empty); }
        }
        public new UIElementBorderStyle BorderStyle { get; set; }
        public bool UseAppStyling { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public enum ScreenPosition { DynamicResolver, BottomRight }
    public enum AnimationScrollDirection { Default, Vertical, Horizontal }
    public enum AnimationStyle { Default, EaseOut }
    public enum MultipleWindowDisplayStyle { Default, Cascade }

    public class UltraDesktopAlertShowWindowInfo
    {
        public string Caption { get; set; }
        public string Text { get; set; }
        public string FooterText { get; set; }
        public Image Image { get; set; }
        public bool PinButtonVisible { get; set; }
        public bool Pinned { get; set; }
        public ScreenPosition ScreenPosition { get; set; }
        public object Data { get; set; }
    }

    public class DesktopAlertLinkClickedArgs
    {
        public DesktopAlertLinkClickedArgs(string linkRef) { LinkRef = linkRef; }
        public string LinkRef { get; }
        public bool OpenLink { get; set; } = true;
    }

    public class DesktopAlertLinkClickedEventArgs : EventArgs
    {
        public DesktopAlertLinkClickedEventArgs(UltraDesktopAlertShowWindowInfo windowInfo, string linkRef)
        {
            WindowInfo = windowInfo;
            LinkClickedArgs = new DesktopAlertLinkClickedArgs(linkRef);
        }
        public UltraDesktopAlertShowWindowInfo WindowInfo { get; }
        public DesktopAlertLinkClickedArgs LinkClickedArgs { get; }
    }

    public delegate void DesktopAlertLinkClickedHandler(object sender, DesktopAlertLinkClickedEventArgs e);

    /// <summary>Shows each alert as a small top-most window at the bottom right of the screen.</summary>
    public class UltraDesktopAlert : Component
    {
        public UltraDesktopAlert() { }
        public UltraDesktopAlert(IContainer container) { container?.Add(this); }

        public event DesktopAlertLinkClickedHandler DesktopAlertLinkClicked;

        /// <summary>
        /// The animation, appearance and multiple-window settings are stored but never read. Each
        /// alert appears at once, with no animation, in the same place, so several alerts overlap.
        /// The Infragistics alert animates its windows in.
        /// </summary>
        public AnimationScrollDirection AnimationScrollDirectionShow { get; set; }
        public AnimationStyle AnimationStyleShow { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance TextAppearance { get; set; } = new Appearance();
        public DefaultableBoolean TreatTextAsLink { get; set; }
        public MultipleWindowDisplayStyle MultipleWindowDisplayStyle { get; set; }
        private const int AutoCloseDelay = 5000;

        public void Show(UltraDesktopAlertShowWindowInfo info)
        {
            var form = new Form
            {
                FormBorderStyle = FormBorderStyle.FixedToolWindow,
                ShowInTaskbar = false,
                TopMost = true,
                StartPosition = FormStartPosition.Manual,
                Size = new Size(320, 140),
                Text = info.Caption ?? "",
            };
            var link = new LinkLabel { Dock = DockStyle.Fill, Text = StripTags(info.Text), AutoEllipsis = true };
            if (TreatTextAsLink == DefaultableBoolean.True)
                link.LinkClicked += (s, e) =>
                {
                    var args = new DesktopAlertLinkClickedEventArgs(info, FirstHref(info.Text));
                    DesktopAlertLinkClicked?.Invoke(this, args);
                    if (args.LinkClickedArgs.OpenLink && !string.IsNullOrEmpty(args.LinkClickedArgs.LinkRef))
                        System.Diagnostics.Process.Start(args.LinkClickedArgs.LinkRef);
                };
            else
                link.LinkArea = new LinkArea(0, 0);
            form.Controls.Add(link);
            if (!string.IsNullOrEmpty(info.FooterText))
                form.Controls.Add(new Label { Dock = DockStyle.Bottom, Text = info.FooterText });
            // The position ignores info.ScreenPosition. It is always the bottom right corner of
            // the primary screen's working area, 8 pixels in from each edge. For a 1920×1040
            // working area at the origin, the window lands at (1592, 892).
            Rectangle area = Screen.PrimaryScreen.WorkingArea;
            form.Location = new Point(area.Right - form.Width - 8, area.Bottom - form.Height - 8);
            if (!info.Pinned)
            {
                var timer = new Timer { Interval = AutoCloseDelay };
                timer.Tick += (s, e) => { timer.Dispose(); form.Close(); };
                timer.Start();
            }
            form.Show();
        }

        private static string StripTags(string html)
        {
            if (html == null) return "";
            string text = System.Text.RegularExpressions.Regex.Replace(html, "<br ?/?>", Environment.NewLine, System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            return System.Net.WebUtility.HtmlDecode(System.Text.RegularExpressions.Regex.Replace(text, "<[^>]*>", ""));
        }

        private static string FirstHref(string html)
        {
            var m = System.Text.RegularExpressions.Regex.Match(html ?? "", "href=[\"']([^\"']*)[\"']", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            return m.Success ? m.Groups[1].Value : "";
        }
    }
}
