// Stand-in for Infragistics tool tips, progress bar, activity indicator, form manager, toolbars and message box
// (Infragistics WinForms, not served here): own code, written from the callers.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    /// <summary>A tool tip shown at a screen point, built on the WinForms ToolTip.</summary>
    public class ToolTip : IDisposable
    {
        private readonly Control _owner;
        private System.Windows.Forms.ToolTip _tip;
        private Form _host;

        public ToolTip(Control owner) { _owner = owner; }

        public int AutoPopDelay { get; set; } = 5000;
        public Image CustomToolTipImage { get; set; }
        public bool DisplayShadow { get; set; }
        public ToolTipDisplayStyle DisplayStyle { get; set; }
        public ToolTipImage ToolTipImage { get; set; }
        public string ToolTipText { get; set; }
        public string ToolTipTitle { get; set; }
        public ToolTipTextStyle ToolTipTextStyle { get; set; }
        public bool UseAppStyling { get; set; }
        public Font Font { get; set; }
        public Font TitleFont { get; set; }
        public bool IsVisible { get; private set; }

        public void Show(Point location, bool autoPop) => Show(location, 0, autoPop, false, false, Rectangle.Empty, false, false);

        /// <summary>
        /// The initialDelay, hideOnMouseMove, hideOnClick, exclusionRect, excludeX and excludeY
        /// arguments are ignored in this stub, so the tip shows at once. The Infragistics ToolTip
        /// uses them for delay, hiding and placement. Only title and text are shown; display style,
        /// image, shadow and fonts are kept but not applied.
        /// </summary>
        public void Show(Point location, int initialDelay, bool autoPop, bool hideOnMouseMove, bool hideOnClick,
            Rectangle exclusionRect, bool excludeX, bool excludeY)
        {
            Hide();
            Control anchor = _owner;
            if (anchor == null)
            {
                _host = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, TopMost = true,
                    StartPosition = FormStartPosition.Manual, Size = new Size(1, 1), Location = location, Opacity = 0 };
                _host.Show();
                anchor = _host;
            }
            _tip = new System.Windows.Forms.ToolTip { ToolTipTitle = ToolTipTitle ?? "", IsBalloon = false };
            Point client = anchor.PointToClient(location);
            if (autoPop) _tip.Show(ToolTipText ?? "", anchor, client, AutoPopDelay);
            else _tip.Show(ToolTipText ?? "", anchor, client);
            IsVisible = true;
        }

        public void Hide()
        {
            _tip?.Dispose();
            _tip = null;
            _host?.Dispose();
            _host = null;
            IsVisible = false;
        }

        public void Dispose() => Hide();
    }
}

namespace Infragistics.Win.UltraWinToolTip
{
    /// <summary>Tool tips for controls, on a WinForms ToolTip.</summary>
    public class UltraToolTipManager : System.Windows.Forms.ToolTip
    {
        public UltraToolTipManager() { }
        public UltraToolTipManager(IContainer container) : base(container) { }
        public Infragistics.Win.ToolTipImage ToolTipImage { get; set; }
        public ToolTipTextStyle ToolTipTextStyle { get; set; }
        public ToolTipDisplayStyle DisplayStyle { get; set; }
    }
}

namespace Infragistics.Win.UltraWinProgressBar
{
    /// <summary>
    /// Appearance, FillAppearance, BorderStyle, TextVisible and the flat and theme options are only
    /// kept in this stub. The bar paints as a plain WinForms ProgressBar, which shows no text,
    /// unlike the Infragistics bar, which draws them.
    /// </summary>
    public class UltraProgressBar : ProgressBar, ISupportInitialize
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance FillAppearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        public bool TextVisible { get; set; } = true;
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseFlatMode { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win.UltraActivityIndicator
{
    public enum ActivityIndicatorViewStyle { Default, Continuous, Marquee }

    /// <summary>An endless activity bar: a marquee ProgressBar.</summary>
    public class UltraActivityIndicator : ProgressBar, ISupportInitialize
    {
        public UltraActivityIndicator() { Style = ProgressBarStyle.Marquee; }
        public int AnimationSpeed { get => MarqueeAnimationSpeed; set => MarqueeAnimationSpeed = value; }
        public Appearance Appearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        public int MarqueeMarkerWidth { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseFlatMode { get; set; }
        public ActivityIndicatorViewStyle ViewStyle { get; set; }
        /// <summary>
        /// The stub ignores resetPosition in Start and Stop, and also ignores ViewStyle and
        /// MarqueeMarkerWidth. Stop only sets the marquee speed to zero.
        /// </summary>
        public void Start(bool resetPosition) { Style = ProgressBarStyle.Marquee; MarqueeAnimationSpeed = Math.Max(1, MarqueeAnimationSpeed); }
        public void Stop(bool resetPosition) { MarqueeAnimationSpeed = 0; }
        public void BeginInit() { }
        public void EndInit() { }
    }
}

namespace Infragistics.Win.UltraWinToolbars
{
    public static class Resources
    {
        public static ResourceCustomizer Customizer { get; } = new ResourceCustomizer();
    }
}

namespace Infragistics.Win.UltraWinForm
{
    public enum UltraFormStyle { Default, Office2007, Office2007Communicator }
    public enum DockedPosition { Left, Right, Top, Bottom }

    public class UltraFormStyleSettings
    {
        public Appearance CaptionAreaAppearance { get; set; } = new Appearance();
        public UltraFormStyle Style { get; set; }
    }

    /// <summary>Styles a form's frame; the form keeps its own WinForms frame here.</summary>
    public class UltraFormManager : Component, ISupportInitialize
    {
        public UltraFormManager() { }
        public UltraFormManager(IContainer container) { container?.Add(this); }
        public Form Form { get; set; }
        public UltraFormStyleSettings FormStyleSettings { get; } = new UltraFormStyleSettings();
        public IUIElementCreationFilter CreationFilter { get; set; }
        public bool UseAppStyling { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>The frame edge the form manager would draw; an empty docked panel here.</summary>
    public class UltraFormDockArea : Panel
    {
        private DockedPosition _position;
        public DockedPosition DockedPosition
        {
            get => _position;
            set { _position = value; Dock = value == DockedPosition.Left ? DockStyle.Left : value == DockedPosition.Right ? DockStyle.Right : value == DockedPosition.Top ? DockStyle.Top : DockStyle.Bottom; }
        }
        public UltraFormManager FormManager { get; set; }
        public int InitialResizeAreaExtent { get; set; }
        public bool UseAppStyling { get; set; }
    }

    public class UltraFormCaptionAreaUIElement : UIElement
    {
        public UltraFormCaptionAreaUIElement(UIElement parent) : base(parent) { }
    }

    public class UltraFormCaptionUIElement : UIElement
    {
        public UltraFormCaptionUIElement(UIElement parent) : base(parent) { }
    }

    public class UltraFormCaptionButtonUIElement : UIElement
    {
        public UltraFormCaptionButtonUIElement(UIElement parent) : base(parent) { }
    }
}
