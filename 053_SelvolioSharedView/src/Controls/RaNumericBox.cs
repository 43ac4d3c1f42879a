/*
 * A text box for editing a double. It parses the typed text into Value, clamps it to Minimum and
 * Maximum, and raises ValueChanged when the number changes. PreviewKeyDown limits input to digits,
 * the decimal separator and sign keys. TextChanged does the parsing, and FormatValue turns Value
 * back into text with DecimalPlaces digits. Changes to Value, Minimum, Maximum or DecimalPlaces
 * all go through UpdateMe, which recomputes MaxLength and rewrites Text.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using Selvolio.Shared.View.Extensions;

namespace Selvolio.Shared.View.Controls {
    public class RaNumericBox : RaTextBox {
        /// <summary>
        /// Set only while TextChanged writes a clamped value back into Text, so the nested
        /// TextChanged returns at once.
        /// </summary>
        private bool isTextChanging;
        private readonly char[] _commas;

        public static readonly DependencyProperty AllowEmptyValueProperty =
            DependencyProperty.Register("AllowEmptyValue", typeof(bool), typeof(RaNumericBox), new PropertyMetadata(true));

        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register("Minimum", typeof(double), typeof(RaNumericBox), new PropertyMetadata(Double.MinValue, MinimumChanged));

        public static readonly DependencyProperty MaximumProperty =
            DependencyProperty.Register("Maximum", typeof(double), typeof(RaNumericBox), new PropertyMetadata(Double.MaxValue, MaximumChanged));

        public static readonly DependencyProperty UnitVisabilityProperty =
            DependencyProperty.Register("UnitVisibility", typeof(Visibility), typeof(RaNumericBox), new PropertyMetadata(Visibility.Collapsed));

        public static readonly DependencyProperty UnitProperty =
            DependencyProperty.Register("Unit", typeof(string), typeof(RaNumericBox), new PropertyMetadata(""));

        public static readonly DependencyProperty DecimalPlacesProperty =
            DependencyProperty.Register("DecimalPlaces", typeof(byte), typeof(RaNumericBox), new PropertyMetadata((byte)0, DecimalPlacesChanged));

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(double), typeof(RaNumericBox), new PropertyMetadata(0.0d, ValuePropertyChanged));

        static RaNumericBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaNumericBox), new FrameworkPropertyMetadata(typeof(RaNumericBox)));
        }

        public RaNumericBox()
        {
            PreviewKeyDown += RaNumericBox_PreviewKeyDown;
            PreviewGotKeyboardFocus += RaNumericBox_PreviewGotKeyboardFocus;
            PreviewLostKeyboardFocus += RaNumericBox_PreviewLostKeyboardFocus;
            TextChanged += RaNumericBox_TextChanged;
            _commas = new[] { ',', '.' };
        }

        /// <summary>
        /// Raised from TextChanged when the parsed and clamped Value differs from the value before
        /// the edit.
        /// </summary>
        public event EventHandler<ValueChangedEventArgs> ValueChanged;

        private void OnValueChanged(ValueChangedEventArgs e)
        {
            // Copying the delegate first means the null check and the call use the same handler
            // list.
            var h = ValueChanged;
            if (h != null)
                h(this, e);
        }

        public bool AllowEmptyValue
        {
            get { return (bool)GetValue(AllowEmptyValueProperty); }
            set { SetValue(AllowEmptyValueProperty, value); }
        }

        public double Minimum
        {
            get { return (double)GetValue(MinimumProperty); }
            set { SetValue(MinimumProperty, value); }
        }

        private static void MinimumChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            UpdateMe(d);
        }

        public double Maximum
        {
            get { return (double)GetValue(MaximumProperty); }
            set { SetValue(MaximumProperty, value); }
        }

        private static void MaximumChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            UpdateMe(d);
        }

        public Visibility UnitVisibility
        {
            get { return (Visibility)GetValue(UnitVisabilityProperty); }
            set { SetValue(UnitVisabilityProperty, value); }
        }

        public string Unit
        {
            get { return (string)GetValue(UnitProperty); }
            set { SetValue(UnitProperty, value); }
        }

        public byte DecimalPlaces
        {
            get { return (byte)GetValue(DecimalPlacesProperty); }
            set { SetValue(DecimalPlacesProperty, value); }
        }

        private static void DecimalPlacesChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            UpdateMe(d);
        }

        /// <summary>
        /// Shared by the Value, Minimum, Maximum and DecimalPlaces callbacks. Rewriting Text raises
        /// TextChanged, which parses the formatted text back into Value.
        /// </summary>
        private static void UpdateMe(DependencyObject d)
        {
            (d as RaNumericBox).MaxLength = (d as RaNumericBox).CalcMaxLength();
            (d as RaNumericBox).Text = (d as RaNumericBox).FormatValue((d as RaNumericBox).Value);
        }

        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        private static void ValuePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            UpdateMe(d);
        }

        private bool IsNegativeAllowed
        {
            get { return Minimum < 0; }
        }

        public bool IsPositiveAllowed
        {
            get { return Maximum > 0; }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // RaWindow and InteractionTypeProperty come from the RaTextBox base. When a window is
            // found, InteractionType follows it one-way.
            var parent = RaWindow;

            if (parent != null)
            {
                SetBinding(InteractionTypeProperty, new Binding
                {
                    Source = parent,
                    Path = new PropertyPath(nameof(parent.InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }
        }

        private void RaNumericBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // Leaving the box shows whatever was typed again in FormatValue form, which is empty
            // for zero when AllowEmptyValue is true.
            Text = FormatValue(Value);
        }

        private void RaNumericBox_PreviewGotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // With decimals, only the integer part is selected: "12,50" selects "12". With no
            // comma, IndexOf gives -1 and Math.Max selects nothing. Without decimals, the whole
            // text is selected.
            SelectionStart = 0;
            if (DecimalPlaces > 0)
                SelectionLength = Math.Max(0, Text.IndexOf(','));
            else
                SelectionLength = Text.Length;
        }

        private void RaNumericBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (isTextChanging) return;
            var caretIndex = SelectionStart;
            var prevValue = Value;

            // Periods become commas before double.TryParse, which uses the current culture, so
            // "2.5" and "2,5" read the same under a comma-decimal culture.
            var s = Text.Replace(".", ",");

            // Empty text stays empty only when AllowEmptyValue is true; otherwise it parses as
            // zero. Text that still fails to parse, such as a lone "-", also yields zero.
            if (String.IsNullOrEmpty(s) && !AllowEmptyValue)
                s = "0";

            double value;
            // Assigning Value here can run ValuePropertyChanged and UpdateMe, which rewrite Text
            // while isTextChanging is still false.
            if (double.TryParse(s, out value))
                Value = value;
            else
                Value = 0;

            try
            {
                isTextChanging = true;

                // For example, with Maximum 100 and DecimalPlaces 0, typing "150" sets Value to
                // 100 and Text to "100". The flag makes the resulting TextChanged return early.
                if (Value > Maximum)
                {
                    Value = Maximum;
                    Text = FormatValue(Value);
                }
                else if (Value < Minimum)
                {
                    Value = Minimum;
                    Text = FormatValue(Value);
                }
            }
            finally
            {
                isTextChanging = false;
            }

            SelectionStart = caretIndex;
            if (prevValue != Value)
                OnValueChanged(new ValueChangedEventArgs(prevValue, Value));
        }

        private void RaNumericBox_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.D0:
                case Key.D1:
                case Key.D2:
                case Key.D3:
                case Key.D4:
                case Key.D5:
                case Key.D6:
                case Key.D7:
                case Key.D8:
                case Key.D9:
                case Key.NumPad0:
                case Key.NumPad1:
                case Key.NumPad2:
                case Key.NumPad3:
                case Key.NumPad4:
                case Key.NumPad5:
                case Key.NumPad6:
                case Key.NumPad7:
                case Key.NumPad8:
                case Key.NumPad9:
                    // A digit is swallowed only when the caret is past the separator with nothing
                    // selected and the decimals are full. With DecimalPlaces 2, "1,25" gives 4 - 1
                    // = 3 > 2, so the digit is blocked; "1,2" gives 2, so it is allowed.
                    var indexComma = Text.IndexOf(',');

                    e.Handled = indexComma > -1 && Text.Length - indexComma > DecimalPlaces && SelectionStart > indexComma && SelectionLength == 0;
                    break;
                // The minus keys are always swallowed; instead they prepend "-" to Text when
                // Minimum is negative.
                case Key.Subtract:
                case Key.OemMinus:
                    if (IsNegativeAllowed)
                        Text = "-" + Text;
                    e.Handled = true;
                    break;
                // The plus keys are always swallowed; instead they remove every "-" from Text when
                // Maximum is positive.
                case Key.Add:
                case Key.OemPlus:
                    if (IsPositiveAllowed)
                        Text = Text.Replace("-", string.Empty);
                    e.Handled = true;
                    break;
                case Key.Decimal:
                case Key.OemComma:
                case Key.OemPeriod:
                    // Separator keys are refused outright when there are no decimals. Otherwise
                    // the key passes only if the text has no comma yet and the caret is at its
                    // end.
                    if (DecimalPlaces == 0)
                    {
                        e.Handled = true;
                        break;
                    }
                    var commaIndex = Text.IndexOf(',');
                    if (commaIndex <= -1 && Text.Length - SelectionStart <= 0)
                        break;
                    e.Handled = true;
                    break;
            }
            // Letters A to Z are blocked unless Control is the only modifier, so shortcuts such as
            // Ctrl+C still work.
            if (!e.Handled)
                e.Handled = e.KeyboardDevice.Modifiers != ModifierKeys.Control
                            && e.Key >= Key.A
                            && e.Key <= Key.Z;
        }

        /// <summary>
        /// Takes the longer string form of Maximum or Minimum, adds one when Minimum is negative,
        /// then adds a separator and DecimalPlaces digits. For Maximum 100, Minimum 0 and 2 places:
        /// 3 + 1 + 2 = 6, enough for "100,00".
        /// </summary>
        private int CalcMaxLength()
        {
            var l = Convert.ToString(Maximum).Length;
            l = Math.Max(l, Convert.ToString(Minimum).Length);
            if (Minimum < 0d)
                l++;
            if (DecimalPlaces > 0)
            {
                l++;
                l += DecimalPlaces;
            }
            return l;
        }

        private string FormatValue(double v)
        {
            // Clamping first shows out-of-range values as the nearest bound. Zero with
            // AllowEmptyValue gives empty text; otherwise the result is fixed-point, so 2.5 with 2
            // places gives 2.50 with the culture's separator.
            v = Math.Max(Minimum, v);
            v = Math.Min(Maximum, v);

            if (v == 0 && AllowEmptyValue)
                return string.Empty;

            return v.ToString("F" + DecimalPlaces);
        }
    }

    /// <summary>
    /// Carries the Value from before and after an edit in TextChanged.
    /// </summary>
    public class ValueChangedEventArgs : EventArgs
    {
        public readonly double LastValue;
        public readonly double NewValue;

        public ValueChangedEventArgs(double lastValue, double newValue)
        {
            LastValue = lastValue;
            NewValue = newValue;
        }
    }
}
