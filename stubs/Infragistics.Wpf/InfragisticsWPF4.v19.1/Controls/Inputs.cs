// Stand-in for the Infragistics WPF input editors (XamMaskedInput, XamDateTimeInput, XamNumericInput)
// and sliders: own code, written from what the callers use. The inputs are text boxes whose Value
// is parsed from and shown as text in the format the mask gives.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Infragistics.Controls.Editors
{
    public enum DropDownButtonDisplayMode { Always, Never, MouseOver, Focused }

    public enum SpinButtonDisplayMode { Always, Never, MouseOver, Focused }

    /// <summary>A text box with a mask and a typed Value that follows the text.</summary>
    public abstract class XamMaskedInput : TextBox
    {
        public static readonly DependencyProperty MaskProperty = DependencyProperty.Register(
            nameof(Mask), typeof(string), typeof(XamMaskedInput), new PropertyMetadata(null, (d, e) => ((XamMaskedInput)d).ShowValue()));

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(object), typeof(XamMaskedInput),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((XamMaskedInput)d).ShowValue()));

        public static readonly DependencyProperty SpinButtonDisplayModeProperty = DependencyProperty.Register(
            nameof(SpinButtonDisplayMode), typeof(SpinButtonDisplayMode), typeof(XamMaskedInput), new PropertyMetadata(SpinButtonDisplayMode.Never));

        /// <summary>The text box's frame and text, beside a collapsed "ErrorPanel" part with a tooltip (as the editors' template has).</summary>
        private static readonly ControlTemplate DefaultTemplate = (ControlTemplate)System.Windows.Markup.XamlReader.Parse(
            "<ControlTemplate TargetType='TextBox' xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' xmlns:x='http://schemas.microsoft.com/winfx/2006/xaml'><Grid>" +
            "<Border Background='{TemplateBinding Background}' BorderBrush='{TemplateBinding BorderBrush}' BorderThickness='{TemplateBinding BorderThickness}'><ScrollViewer x:Name='PART_ContentHost' /></Border>" +
            "<Border x:Name='ErrorPanel' Visibility='Collapsed'><Border.ToolTip><ToolTip /></Border.ToolTip></Border></Grid></ControlTemplate>");

        private bool _showing;

        protected XamMaskedInput()
        {
            Template = DefaultTemplate;
        }

        public string Mask
        {
            get { return (string)GetValue(MaskProperty); }
            set { SetValue(MaskProperty, value); }
        }

        public object Value
        {
            get { return GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public SpinButtonDisplayMode SpinButtonDisplayMode
        {
            get { return (SpinButtonDisplayMode)GetValue(SpinButtonDisplayModeProperty); }
            set { SetValue(SpinButtonDisplayModeProperty, value); }
        }

        /// <summary>The value of the text, or null when the text holds none.</summary>
        protected abstract object Parse(string text);

        protected abstract string Format(object value);

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (_showing) return;
            _showing = true;
            try { Value = Parse(Text); }
            finally { _showing = false; }
        }

        private void ShowValue()
        {
            if (_showing) return;
            _showing = true;
            try { Text = Value == null ? string.Empty : Format(Value); }
            finally { _showing = false; }
        }
    }

    /// <summary>Date and time input with a drop-down calendar.</summary>
    public class XamDateTimeInput : XamMaskedInput
    {
        public static readonly DependencyProperty DropDownButtonDisplayModeProperty = DependencyProperty.Register(
            nameof(DropDownButtonDisplayMode), typeof(DropDownButtonDisplayMode), typeof(XamDateTimeInput),
            new PropertyMetadata(DropDownButtonDisplayMode.MouseOver));

        public static readonly DependencyProperty IsDropDownOpenProperty = DependencyProperty.Register(
            nameof(IsDropDownOpen), typeof(bool), typeof(XamDateTimeInput),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => { if ((bool)e.NewValue) ((XamDateTimeInput)d).DropDownOpened?.Invoke(d, EventArgs.Empty); }));

        public DropDownButtonDisplayMode DropDownButtonDisplayMode
        {
            get { return (DropDownButtonDisplayMode)GetValue(DropDownButtonDisplayModeProperty); }
            set { SetValue(DropDownButtonDisplayModeProperty, value); }
        }

        public bool IsDropDownOpen
        {
            get { return (bool)GetValue(IsDropDownOpenProperty); }
            set { SetValue(IsDropDownOpenProperty, value); }
        }

        public event EventHandler DropDownOpened;

        /// <summary>The .NET format of the mask: in its date part "mm" is the month, in its time part "hh" runs to 23.</summary>
        private string DateFormat
        {
            get
            {
                var mask = Mask;
                if (string.IsNullOrEmpty(mask)) return CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                var parts = mask.Split(' ');
                for (int i = 0; i < parts.Length; i++)
                {
                    if (parts[i].Contains("d") || parts[i].Contains("y")) parts[i] = parts[i].Replace("mm", "MM");
                    else if (parts[i].Contains("h")) parts[i] = parts[i].Replace("hh", "HH");
                }
                return string.Join(" ", parts);
            }
        }

        protected override object Parse(string text)
        {
            DateTime value;
            if (DateTime.TryParseExact(text, DateFormat, CultureInfo.CurrentCulture, DateTimeStyles.None, out value)) return value;
            return DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, out value) ? (object)value : null;
        }

        protected override string Format(object value) =>
            value is DateTime date ? date.ToString(DateFormat, CultureInfo.CurrentCulture) : Convert.ToString(value, CultureInfo.CurrentCulture);
    }

    /// <summary>Numeric input.</summary>
    public class XamNumericInput : XamMaskedInput
    {
        protected override object Parse(string text)
        {
            decimal value;
            return decimal.TryParse(text, NumberStyles.Number, CultureInfo.CurrentCulture, out value) ? (object)value : null;
        }

        protected override string Format(object value) => Convert.ToString(value, CultureInfo.CurrentCulture);
    }

    /// <summary>Slider over a numeric range.</summary>
    public class XamNumericRangeSlider : Slider { }

    /// <summary>A thumb of a numeric slider.</summary>
    public class XamSliderNumericThumb : Thumb { }
}
