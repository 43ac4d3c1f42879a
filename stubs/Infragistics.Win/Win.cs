// Stand-in for Infragistics.Win (Infragistics WinForms, not served here): own code, written from the callers.
// Appearances, UI elements and filters keep what callers set and read; Infragistics' own rendering is left out.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum HAlign { Default, Left, Center, Right }
    public enum VAlign { Default, Top, Middle, Bottom }
    public enum TextTrimming { Default, Word, EllipsisCharacter, EllipsisWord }
    public enum TextPlacement { Default, Above, Below, Left, Right, Center }
    public enum ScaleImage { Default, Never, Always }
    public enum UIElementBorderStyle { Default, None, Solid, Inset, Raised }
    public enum UIElementButtonStyle { Default, Button3D, FlatBorderless, FlatButtonBorderless }
    public enum UIElementButtonState { StateButtonUp }
    public enum UIElementInputType { ToolTip }
    public enum ToolTipDisplayStyle { Default, Standard, Office2007, Office2013 }
    public enum ToolTipTextStyle { Default, Formatted }
    public enum ToolTipImage { Default, Custom }
    public enum EmbeddableElementDisplayStyle { Default, Standard, Office2013 }

    [Flags]
    public enum AppearancePropFlags : long { None = 0, BackColor = 1, ForeColor = 2, Image = 4, TextHAlign = 8, TextVAlign = 16 }

    [Flags]
    public enum DrawPhase { None = 0, BeforeDrawElement = 1, BeforeDrawBackColor = 2, BeforeDrawText = 4, AfterDrawElement = 8, BeforeDrawBorders = 16 }

    public class FontData
    {
        public DefaultableBoolean Bold { get; set; }
        public DefaultableBoolean Italic { get; set; }
        public DefaultableBoolean Underline { get; set; }
        public string Name { get; set; }
        public float SizeInPoints { get; set; }
        public string BoldAsString
        {
            get => Bold.ToString();
            set => Bold = (DefaultableBoolean)Enum.Parse(typeof(DefaultableBoolean), value, true);
        }
    }

    /// <summary>Looks of an element: what callers set is kept and read back.</summary>
    public class AppearanceData
    {
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor3DBase { get; set; }
        public object Image { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public FontData FontData { get; } = new FontData();
        public string TextHAlignAsString
        {
            get => TextHAlign.ToString();
            set => TextHAlign = (HAlign)Enum.Parse(typeof(HAlign), value, true);
        }
        public string TextVAlignAsString
        {
            get => TextVAlign.ToString();
            set => TextVAlign = (VAlign)Enum.Parse(typeof(VAlign), value, true);
        }

        /// <summary>Puts the colours, image and bold font that were set onto a WinForms control.</summary>
        internal void ApplyTo(Control control, Size imageSize)
        {
            if (!BackColor.IsEmpty) control.BackColor = BackColor;
            if (!ForeColor.IsEmpty) control.ForeColor = ForeColor;
            if (FontData.Bold == DefaultableBoolean.True) control.Font = new Font(control.Font, control.Font.Style | FontStyle.Bold);
            Image image = Image as Image;
            if (image != null && !imageSize.IsEmpty && image.Size != imageSize) image = new Bitmap(image, imageSize);
            if (control is ButtonBase button) button.Image = image;
            else if (control is Label label) label.Image = image;
        }
    }

    public abstract class AppearanceBase : AppearanceData { }
    public class Appearance : AppearanceBase
    {
        public Appearance() { }
        public Appearance(string key) { Key = key; }
        public string Key { get; set; }
    }

    public class AppearanceEnumerator : IEnumerator<AppearanceBase>
    {
        private readonly IEnumerator<AppearanceBase> _inner;
        internal AppearanceEnumerator(IEnumerator<AppearanceBase> inner) { _inner = inner; }
        public AppearanceBase Current => _inner.Current;
        object IEnumerator.Current => _inner.Current;
        public bool MoveNext() => _inner.MoveNext();
        public void Reset() => _inner.Reset();
        public void Dispose() => _inner.Dispose();
    }

    public class AppearancesCollection : IEnumerable<AppearanceBase>
    {
        private readonly List<AppearanceBase> _items = new List<AppearanceBase>();
        public int Count => _items.Count;
        public AppearanceBase Add(AppearanceBase appearance) { _items.Add(appearance); return appearance; }
        public AppearanceEnumerator GetEnumerator() => new AppearanceEnumerator(_items.GetEnumerator());
        IEnumerator<AppearanceBase> IEnumerable<AppearanceBase>.GetEnumerator() => _items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _items.GetEnumerator();
    }

    public interface IUIElementCreationFilter
    {
        void AfterCreateChildElements(UIElement parent);
        bool BeforeCreateChildElements(UIElement parent);
    }

    public interface IUIElementDrawFilter
    {
        bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams);
        DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams);
    }

    public interface IToolTipItem
    {
        ToolTipInfo GetToolTipInfo(Point mousePosition, UIElement element, UIElement previousToolTipElement, ToolTipInfo toolTipInfoDefault);
    }

    public class ToolTipInfo
    {
        public int AutoPopDelay { get; set; }
        public ToolTipDisplayStyle DisplayStyle { get; set; }
        public Point Location { get; set; }
        public string Title { get; set; }
        public ToolTipImage ToolTipImage { get; set; }
        public string ToolTipText { get; set; }
        public ToolTipTextStyle ToolTipTextStyle { get; set; }
    }

    public class UIElementsCollection : List<UIElement> { }

    /// <summary>A rectangle of a control with child elements; the tree holds what callers build and query.</summary>
    public class UIElement
    {
        private Control _control;
        private readonly UIElementsCollection _children = new UIElementsCollection();

        public UIElement(UIElement parent) { Parent = parent; }

        internal UIElement(Control control, object context) { _control = control; Context = context; }

        public UIElement Parent { get; set; }
        public virtual Control Control => _control ?? Parent?.Control;
        public UIElement ControlElement => Parent == null ? this : Parent.ControlElement;
        public Rectangle Rect { get; set; }
        /// <summary>
        /// This stub returns the whole Rect, with no border width taken off as the Infragistics
        /// element does.
        /// </summary>
        public virtual Rectangle RectInsideBorders => Rect;
        public UIElementsCollection ChildElements => _children;
        public bool Enabled { get; set; } = true;
        public IToolTipItem ToolTipItem { get; set; }
        internal object Context { get; set; }

        public UIElement GetDescendant(Type type)
        {
            foreach (UIElement child in _children)
            {
                if (type.IsInstanceOfType(child)) return child;
                UIElement found = child.GetDescendant(type);
                if (found != null) return found;
            }
            return null;
        }

        public UIElement GetAncestor(Type type)
        {
            for (UIElement e = Parent; e != null; e = e.Parent)
                if (type.IsInstanceOfType(e)) return e;
            return null;
        }

        /// <summary>The nearest object of the given type that this element or its ancestors stand for.</summary>
        public object GetContext(Type type)
        {
            for (UIElement e = this; e != null; e = e.Parent)
                if (e.Context != null && type.IsInstanceOfType(e.Context)) return e.Context;
            return null;
        }

        public virtual UIElement ElementFromPoint(Point point)
        {
            foreach (UIElement child in _children)
            {
                UIElement hit = child.ElementFromPoint(point);
                if (hit != null) return hit;
            }
            return Rect.Contains(point) ? this : null;
        }

        /// <summary>
        /// This stub only invalidates the control and does not recreate the child elements.
        /// Infragistics marks them to be rebuilt.
        /// </summary>
        public void DirtyChildElements(bool invalidate)
        {
            if (invalidate) Control?.Invalidate();
        }

        /// <summary>
        /// This stub never calls these drawing and input hooks, so overrides of them do not run.
        /// Infragistics calls them while drawing the element and handling input.
        /// </summary>
        protected virtual void DrawBackColor(ref UIElementDrawParams drawParams) { }
        protected virtual void DrawFocus(ref UIElementDrawParams drawParams) { }
        protected virtual void PositionChildElements() { }
        protected virtual bool WantsInputNotification(UIElementInputType inputType, Point point) => false;
        protected virtual bool OnMouseDown(MouseEventArgs e, bool adjustableArea, ref UIElement captureMouseForElement) => false;
        protected virtual bool OnMouseUp(MouseEventArgs e) => false;
    }

    public class TextUIElement : UIElement
    {
        public TextUIElement(UIElement parent, string text) : base(parent) { Text = text; }
        public string Text { get; set; }
        public bool WrapText { get; set; }
    }

    public class ImageUIElement : UIElement
    {
        public ImageUIElement(UIElement parent, Image image) : base(parent) { Image = image; }
        public Image Image { get; set; }
    }

    public class ImageAndTextUIElement : UIElement
    {
        public ImageAndTextUIElement(UIElement parent) : base(parent) { }
        public object Image { get; set; }
        public bool DrawsBackColor { get; set; }
        public bool DrawsImageBackground { get; set; }
        public HAlign ImageHAlign { get; set; }
        public VAlign ImageVAlign { get; set; }
        public Size ImagePadding { get; set; }
        public string Text { get; set; }
        public Size Padding { get; set; }
        public bool ReserveShadowSpace { get; set; }
        public Size ScaledImageSize { get; set; }
        public ScaleImage ScaleImage { get; set; }
        public Image ShadowImage { get; set; }
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public int TextPadding { get; set; }
        public TextPlacement TextPlacement { get; set; }
        public bool UseTextPlacement { get; set; }
        public bool WrapText { get; set; }
        public int Angle { get; set; }
    }

    public class ImageAndTextUIElementEx : ImageAndTextUIElement
    {
        public ImageAndTextUIElementEx(UIElement parent) : base(parent) { }
    }

    public class CheckIndicatorUIElement : UIElement
    {
        public CheckIndicatorUIElement(UIElement parent) : base(parent) { }
        public CheckIndicatorUIElement(UIElement parent, CheckBoxUIElement checkBox) : base(parent) { CheckBox = checkBox; }
        public CheckBoxUIElement CheckBox { get; }
        public CheckState CheckState => CheckBox?.CheckState ?? CheckState.Unchecked;
        protected virtual void DrawForeground(ref UIElementDrawParams drawParams) { }
        protected virtual bool DrawTheme(ref UIElementDrawParams drawParams) => false;
    }

    /// <summary>A check box element; a message box shows it as a CheckBox.</summary>
    public class CheckBoxUIElement : UIElement
    {
        private CheckState _checkState;
        public CheckBoxUIElement(UIElement parent) : base(parent) { }
        public string Text { get; set; }
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public CheckState CheckState
        {
            get => _checkState;
            set { if (_checkState != value) { _checkState = value; OnCheckStateChange(); } }
        }
        protected virtual void OnCheckStateChange() { }
    }

    public class ValueListItemCheckBoxUIElement : CheckBoxUIElement
    {
        public ValueListItemCheckBoxUIElement(UIElement parent) : base(parent) { }
    }

    public class EditorWithTextDisplayTextUIElement : UIElement
    {
        public EditorWithTextDisplayTextUIElement(UIElement parent) : base(parent) { }
    }

    /// <summary>A button element; a message box shows it as a Button that runs OnClick.</summary>
    public class ButtonUIElement : UIElement
    {
        protected bool leftButtonDown;
        public ButtonUIElement(UIElement parent) : base(parent) { }
        public string Text { get; set; }
        public Appearance Appearance { get; set; }
        public bool IsDefaultButton { get; set; }
        public bool IsMouseOver { get; internal set; }
        public bool IsMouseDown { get; internal set; }
        public UIElementButtonState ButtonState { get; set; }
        public virtual UIElementButtonStyle ButtonStyle => UIElementButtonStyle.Default;
        /// <summary>
        /// Equals Rect in this stub, with no button border taken off as Infragistics does.
        /// </summary>
        public Rectangle RectInsideButtonBorders => Rect;
        public ImageRegionInfo ImageRegion { get; set; }
        protected virtual bool DrawsFocusRect => false;
        protected virtual void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps) { }
        protected virtual void DrawBorders(ref UIElementDrawParams drawParams) { }
        protected virtual void DrawImage(ref UIElementDrawParams drawParams) { }
        protected virtual void OnClick() { }

        internal void PerformClick()
        {
            leftButtonDown = true;
            try { OnClick(); }
            finally { leftButtonDown = false; }
        }
    }

    public class ImageRegionInfo
    {
        public Region Region { get; set; }
    }

    /// <summary>Drawing arguments of an element; the drawing helpers paint with plain GDI+.</summary>
    public class UIElementDrawParams
    {
        public UIElementDrawParams(UIElement element, Graphics graphics)
        {
            Element = element;
            Graphics = graphics;
        }

        public UIElement Element { get; }
        public Graphics Graphics { get; }
        public UIElement ControlElement => Element?.ControlElement;
        public AppearanceData AppearanceData { get; set; } = new AppearanceData();

        /// <summary>
        /// These glyph infos are empty in this stub and hold no image, unlike the built-in glyphs
        /// that Infragistics supplies.
        /// </summary>
        public static GlyphInfoBase Office2013CheckBoxGlyphInfo { get; } = new GlyphInfoBase();
        public static GlyphInfoBase ScenicRibbonCheckBoxGlyphInfo { get; } = new GlyphInfoBase();
        public static GlyphInfoBase CheckBoxGlyphInfo { get; set; } = new GlyphInfoBase();
        public Rectangle ElementDrawingRect => Element?.Rect ?? Rectangle.Empty;
        public Rectangle ElementDrawingClipRect => Element?.Rect ?? Rectangle.Empty;

        public void DrawImage(Image image, Rectangle rect, bool scale, ImageAttributes attributes)
        {
            if (image == null) return;
            Graphics.DrawImage(image, rect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
        }

        /// <summary>
        /// This stub ignores button style and state and draws a one-pixel solid border.
        /// Infragistics draws the border to match the style, as 3D or flat.
        /// </summary>
        public void DrawButtonBorders(UIElementButtonStyle buttonStyle, UIElementButtonState buttonState, Border3DSide sides)
            => DrawBorders(UIElementBorderStyle.Solid, sides);

        public void DrawFocusRectangle(Rectangle rect)
        {
            ControlPaint.DrawFocusRectangle(Graphics, rect);
        }

        public void DrawBorders(UIElementBorderStyle borderStyle, Border3DSide sides)
            => DrawBorders(borderStyle, sides, AppearanceData.BorderColor.IsEmpty ? SystemColors.ControlDark : AppearanceData.BorderColor, Element.Rect, Element.Rect);

        /// <summary>
        /// This stub draws every style but None as a one-pixel solid line and ignores clipRect.
        /// Infragistics draws Inset and Raised as 3D borders.
        /// </summary>
        public void DrawBorders(UIElementBorderStyle borderStyle, Border3DSide sides, Color color, Rectangle r, Rectangle clipRect)
        {
            if (borderStyle == UIElementBorderStyle.None) return;
            using (Pen pen = new Pen(color))
            {
                if ((sides & Border3DSide.Left) != 0) Graphics.DrawLine(pen, r.Left, r.Top, r.Left, r.Bottom - 1);
                if ((sides & Border3DSide.Top) != 0) Graphics.DrawLine(pen, r.Left, r.Top, r.Right - 1, r.Top);
                if ((sides & Border3DSide.Right) != 0) Graphics.DrawLine(pen, r.Right - 1, r.Top, r.Right - 1, r.Bottom - 1);
                if ((sides & Border3DSide.Bottom) != 0) Graphics.DrawLine(pen, r.Left, r.Bottom - 1, r.Right - 1, r.Bottom - 1);
            }
        }
    }

    /// <summary>How check boxes and option buttons draw their glyph; kept as set.</summary>
    public class GlyphInfoBase
    {
        public GlyphInfoBase() { }

        protected GlyphInfoBase(Bitmap combinedGlyphImage, int rows, string description)
        {
            CombinedImage = combinedGlyphImage;
            GlyphSize = new Size(combinedGlyphImage.Width / 5, combinedGlyphImage.Height / rows);
            Description = description;
        }

        public Bitmap CombinedImage { get; }
        public Size GlyphSize { get; }
        public string Description { get; }
    }

    /// <summary>Check box glyphs cut from one combined image: rows Unchecked, Checked, Indeterminate;
    /// columns Disabled, Normal, MouseOver, Pressed, PressedAndOver; all cells one size.</summary>
    public class CheckBoxImageGlyphInfo : GlyphInfoBase
    {
        public CheckBoxImageGlyphInfo(Bitmap combinedGlyphImage, string description)
            : base(combinedGlyphImage, 3, description) { }
    }

    /// <summary>Option button glyphs: rows Unchecked, Checked; columns as CheckBoxImageGlyphInfo.</summary>
    public class RadioButtonImageGlyphInfo : GlyphInfoBase
    {
        public RadioButtonImageGlyphInfo(Bitmap combinedGlyphImage, string description)
            : base(combinedGlyphImage, 2, description) { }
    }

    public static class Office2013ColorTable
    {
        public static class Colors
        {
            public static Color ButtonForeColorDisabled => Color.FromArgb(160, 160, 160);
        }
    }

    /// <summary>Replacement strings for the controls' built-in texts.</summary>
    public class ResourceCustomizer
    {
        private readonly Dictionary<string, string> _strings = new Dictionary<string, string>();
        /// <summary>
        /// This stub stores the strings but nothing reads them, so built-in texts stay unchanged.
        /// In Infragistics a customized string replaces the control's own text.
        /// </summary>
        public void SetCustomizedString(string name, string value) { _strings[name] = value; }
    }

    public static class Resources
    {
        public static ResourceCustomizer Customizer { get; } = new ResourceCustomizer();
    }

    public enum ValueListDisplayStyle { Default, DisplayTextAndPicture }

    public class ValueListItem
    {
        public ValueListItem(object dataValue, string displayText) { DataValue = dataValue; DisplayText = displayText; }
        public object DataValue { get; set; }
        public string DisplayText { get; set; }
        public object Tag { get; set; }
        public AppearanceData Appearance { get; } = new Appearance();
        public override string ToString() => DisplayText;
    }

    public class ValueListItemsCollection : List<ValueListItem>
    {
        public ValueListItem Add(object dataValue, string displayText)
        {
            var item = new ValueListItem(dataValue, displayText);
            Add(item);
            return item;
        }
    }

    /// <summary>A list of values with display texts, as a grid cell's drop-down uses it.</summary>
    public class ValueList
    {
        public ValueList() { }
        public ValueListItemsCollection ValueListItems { get; } = new ValueListItemsCollection();
        public int ItemCount => ValueListItems.Count;
        public int SelectedItemIndex { get; set; } = -1;
        public ValueListDisplayStyle DisplayStyle { get; set; }
        public ScaleImage ScaleItemImage { get; set; }
        public object GetValue(int index) => index >= 0 && index < ValueListItems.Count ? ValueListItems[index].DataValue : null;
        public string GetText(object dataValue)
        {
            foreach (ValueListItem item in ValueListItems)
                if (Equals(item.DataValue, dataValue)) return item.DisplayText;
            return null;
        }
    }
}
