/*
 * A numeric input control made of a text box for a nullable decimal and a label showing a unit.
 * Every text change is checked: rejected text is reverted to the last accepted text and selection,
 * and accepted text is written to Value only when it is already within range and precision. Values
 * from the text and from bindings alike pass through GetEffectiveValue, which turns null into zero
 * unless empties are allowed, rounds to Decimals and clamps to MinValue and MaxValue. On losing
 * focus the last accepted text is committed and reformatted. Changes to MinValue, MaxValue or
 * Decimals that cannot coexist are undone later on the dispatcher.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;
using System.Windows.Input;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Selvolio.Shared.View.UserControls
{
	/// <summary>
	/// Interaction logic for RaUnitNumberBox.xaml
	/// </summary>
	public partial class RaUnitNumberBox : UserControl
	{
		/// <summary>
		/// In this class OnValueChanged is called only from CoerceAndSetValue, so a Value set
		/// through a binding or the property setter does not raise this event.
		/// </summary>
		public event EventHandler ValueChanged;
		protected virtual void OnValueChanged()
		{
			if (null != ValueChanged)
				ValueChanged(this, EventArgs.Empty);
		}

		#region DependencyProperty

		/// <summary>
		/// Defaults to zero rather than null and binds two-way, so a bound source receives the
		/// coerced number.
		/// </summary>
		public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
			"Value", typeof(decimal?), typeof(RaUnitNumberBox),
			new FrameworkPropertyMetadata(
				decimal.Zero,
				// PropertyChangedCallback
				ValuePropertyChangedCallback) { BindsTwoWayByDefault = true });

		public static readonly DependencyProperty ShowThousandsSeparatorProperty = DependencyProperty.Register(
			"ShowThousandsSeparator", typeof(bool), typeof(RaUnitNumberBox),
			new PropertyMetadata(true, ShowThousandsSeparatorPropertyChangedCallback));

		public static readonly DependencyProperty MinValueProperty = DependencyProperty.Register(
			"MinValue", typeof(decimal?), typeof(RaUnitNumberBox),
			new FrameworkPropertyMetadata(
				default(decimal?),
				// PropertyChangedCallback
				MinValuePropertyChangedCallback) { BindsTwoWayByDefault = true });

		public static readonly DependencyProperty MaxValueProperty = DependencyProperty.Register(
			"MaxValue", typeof(decimal?), typeof(RaUnitNumberBox),
			new FrameworkPropertyMetadata(
				default(decimal?),
				// PropertyChangedCallback
				MaxValuePropertyChangedCallback) { BindsTwoWayByDefault = true });

		public static readonly DependencyProperty AllowEmptyValueProperty = DependencyProperty.Register(
			"AllowEmptyValue", typeof(bool), typeof(RaUnitNumberBox),
			new PropertyMetadata(false, AllowEmptyValuePropertyChangedCallback));

		/// <summary>
		/// Null means no fixed number of fractional digits: no rounding is applied and the text
		/// shows up to 30 optional digits.
		/// </summary>
		public static readonly DependencyProperty DecimalsProperty = DependencyProperty.Register(
			"Decimals", typeof(int?), typeof(RaUnitNumberBox),
			new FrameworkPropertyMetadata(
				default(int?),
				// PropertyChangedCallback
				DecimalsPropertyChangedCallback) { BindsTwoWayByDefault = true });

		public static readonly DependencyProperty UnitProperty = DependencyProperty.Register(
			"Unit", typeof(string), typeof(RaUnitNumberBox),
			new PropertyMetadata("", UnitPeroptyChangedCallback));

		/// <summary>
		/// Gives every instance a grey one-pixel border and makes the control itself focusable, so
		/// OnGotFocus can pass focus on to the inner text box.
		/// </summary>
		static RaUnitNumberBox()
		{
			Control.BorderBrushProperty.OverrideMetadata(
				typeof(RaUnitNumberBox),
				new FrameworkPropertyMetadata(new SolidColorBrush(Color.FromArgb(255, 142, 150, 153))));
			Control.BorderThicknessProperty.OverrideMetadata(
				typeof(RaUnitNumberBox),
				new FrameworkPropertyMetadata(new Thickness(1)));
			UIElement.FocusableProperty.OverrideMetadata(
				typeof(RaUnitNumberBox),
				new FrameworkPropertyMetadata(true));
		}

		#endregion DependencyProperty

		#region constructor

		/// <summary>
		/// _lastValid holds the last text that parsed, and the two selection fields the last
		/// recorded selection; TextChanged restores them when an edit is rejected.
		/// </summary>
		private string _lastValid = "";
		private int _lastSelectionStart;
		private int _lastSelectionLength;

		public RaUnitNumberBox()
		{
			InitializeComponent();
			// Fills the text box from the default Value of zero, so a new control shows 0 before
			// any binding applies.
			SyncText();
		}

		#endregion constructor

		/// <summary>
		/// Gets or sets whether all content will be selected when the control receives keyboard focus.
		/// </summary>
		/// <value>
		/// 	<c>true</c> if all content will be selected when the control receives focus; otherwise, <c>false</c>.
		/// </value>
		public bool SelectAllOnGotFocus { get; set; }

		#region properties

		public decimal? Value {
			get { return (decimal?)GetValue(ValueProperty); }
			set { SetValue(ValueProperty, value); }
		}
		private static void ValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (null != numberBox)
				{
					decimal? value = e.NewValue is decimal ? (decimal)e.NewValue : default(decimal?);
					decimal? effectiveValue = numberBox.GetEffectiveValue(value);
					if (!effectiveValue.Equals(value))
					{
						// Setting Value from inside its own change callback is deferred to the
						// dispatcher; the later set re-enters this callback with a value that is
						// already effective.
						numberBox.Dispatcher?.BeginInvoke((Action)delegate ()
						{
							numberBox.Value = effectiveValue;
						});
					}
					// While the text box has focus the text is left alone so partial input and the
					// caret are not overwritten; LostFocus reformats it afterwards.
					if (!numberBox.PART_textBox.IsFocused)
					{
						numberBox.SyncText();
						numberBox.GetBindingExpression(ValueProperty)?.UpdateSource();
					}
				}
			}
		}
		private void SyncText()
		{
			// With ShowThousandsSeparator and Decimals 2 the format is "#,0.00", so 1234.5 shows
			// as 1,234.50 in an English culture; with Decimals null up to 30 optional fractional
			// digits are shown and trailing zeros are dropped.
			string format = ShowThousandsSeparator
				? "#,0." + (Decimals != null ? new string('0', (int)Decimals) : new string('#', 30))
				: "#0." + (Decimals != null ? new string('0', (int)Decimals) : new string('#', 30));
			PART_textBox.Text = (Value != null ? ((decimal)Value).ToString(format) : null) ?? "";
		}

		public bool ShowThousandsSeparator {
			get { return (bool)GetValue(ShowThousandsSeparatorProperty); }
			set { SetValue(ShowThousandsSeparatorProperty, value); }
		}
		private static void ShowThousandsSeparatorPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (!numberBox.PART_textBox.IsFocused)
				{
					numberBox.SyncText();
				}
			}
		}

		public decimal? MinValue {
			get { return (decimal?)GetValue(MinValueProperty); }
			set { SetValue(MinValueProperty, value); }
		}
		/// <summary>
		/// The new bound is already stored when this runs; an invalid combination is undone by
		/// scheduling the old value back, whose own callback then coerces Value.
		/// </summary>
		private static void MinValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (null != numberBox)
				{
					decimal? value = e.NewValue is decimal ? (decimal)e.NewValue : default(decimal?);
					if (!IsCombinationValid(value, numberBox.MaxValue, numberBox.Decimals))
					{
						numberBox.Dispatcher?.BeginInvoke((Action)delegate ()
						{
							numberBox.SetValue(MinValueProperty, e.OldValue is decimal ? (decimal)e.OldValue : default(decimal?));
						});
					}
					else
					{
						numberBox.CoerceAndSetValue(numberBox.Value);
					}
				}
			}
		}

		public decimal? MaxValue {
			get { return (decimal?)GetValue(MaxValueProperty); }
			set { SetValue(MaxValueProperty, value); }
		}
		private static void MaxValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (null != numberBox)
				{
					decimal? value = e.NewValue is decimal ? (decimal)e.NewValue : default(decimal?);
					if (!IsCombinationValid(numberBox.MinValue, value, numberBox.Decimals))
					{
						numberBox.Dispatcher?.BeginInvoke((Action)delegate ()
						{
							numberBox.SetValue(MaxValueProperty, e.OldValue is decimal ? (decimal)e.OldValue : default(decimal?));
						});
					}
					else
					{
						numberBox.CoerceAndSetValue(numberBox.Value);
					}
				}
			}
		}

		public bool AllowEmptyValue {
			get { return (bool)GetValue(AllowEmptyValueProperty); }
			set { SetValue(AllowEmptyValueProperty, value); }
		}
		/// <summary>
		/// Turning empties off while Value is null replaces it with zero; turning them on keeps the
		/// current value.
		/// </summary>
		private static void AllowEmptyValuePropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (null == numberBox.Value && !numberBox.AllowEmptyValue)
				{
					numberBox.Value = default(decimal);
				}
			}
		}

		public int? Decimals {
			get { return (int?)GetValue(DecimalsProperty); }
			set { SetValue(DecimalsProperty, value); }
		}
		/// <summary>
		/// Besides coercing Value this reformats the text, because the digit count is part of the
		/// format string even when Value itself does not change.
		/// </summary>
		private static void DecimalsPropertyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				int? value = e.NewValue is int ? (int)e.NewValue : default(int?);
				RaUnitNumberBox numberBox = d as RaUnitNumberBox;
				if (null != numberBox)
				{
					if (!IsCombinationValid(numberBox.MinValue, numberBox.MaxValue, value))
					{
						numberBox.Dispatcher?.BeginInvoke((Action)delegate ()
						{
							numberBox.SetValue(DecimalsProperty, e.OldValue is int ? (int)e.OldValue : default(int?));
						});
					}
					else
					{
						numberBox.CoerceAndSetValue(numberBox.Value);
						numberBox.SyncText();
					}
				}
			}
		}

		/// <summary>
		/// Rejects negative Decimals, MinValue above MaxValue, and bounds with no value on the
		/// Decimals grid between them: MinValue 0.21 and MaxValue 0.29 with Decimals 1 snap to 0.3
		/// and 0.2, so no valid value exists.
		/// </summary>
		private static bool IsCombinationValid(decimal? minValue, decimal? maxValue, int? decimals)
		{
			if (decimals.HasValue && decimals.Value < 0)
			{
				return false;
			}

			if (IsMinMaxValid(minValue, maxValue))
			{
				if (minValue.HasValue && maxValue.HasValue && decimals.HasValue)
				{
					decimal minValueCeil = DecimalCeiling(minValue.Value, decimals.Value);
					decimal maxValueFloor = DecimalFloor(maxValue.Value, decimals.Value);

					if (minValueCeil > maxValueFloor)
						return false;
				}
			}
			else
				return false;
			return true;
		}

		private static decimal DecimalFloor(decimal rawValue, int decimals)
		{
			return DecimalFloorCeiling(rawValue, decimals, ToName_CeilingFloor.Floor);
		}
		private static decimal DecimalCeiling(decimal rawValue, int decimals)
		{
			return DecimalFloorCeiling(rawValue, decimals, ToName_CeilingFloor.Ceiling);
		}
		/// <summary>
		/// k is one unit of the last kept digit, 0.01 for 2 decimals. Decimal % keeps the
		/// dividend's sign, so for -0.25 with 1 decimal the remainder is -0.05, floor gives -0.3
		/// and ceiling -0.2.
		/// </summary>
		private static decimal DecimalFloorCeiling(decimal rawValue, int decimals, ToName_CeilingFloor ceilingFloor)
		{
			decimal k = 1m;
			for (int i = 0; i < decimals; i++)
			{
				k = k * 0.1m;
			}
			decimal remainder = rawValue % k;
			// Values already on the grid, zero included, are returned unchanged.
			if (remainder == 0m)
			{
				return rawValue;
			}
			switch (ceilingFloor)
			{
				case ToName_CeilingFloor.Floor:
					return rawValue > 0m ? (rawValue - remainder) : (rawValue - remainder - k);
				case ToName_CeilingFloor.Ceiling:
					return rawValue > 0m ? (rawValue - remainder + k) : (rawValue - remainder);
				default:
					throw new NotSupportedException();
			}
		}

		private static bool IsMinMaxValid(decimal? minValue, decimal? maxValue)
		{
			if (minValue.HasValue && maxValue.HasValue)
			{
				return minValue <= maxValue;
			}
			return true;
		}

		private enum ToName_CeilingFloor
		{
			Floor,
			Ceiling
		}

		public string Unit {
			get { return (string)GetValue(UnitProperty); }
			set { SetValue(UnitProperty, value); }
		}
		private static void UnitPeroptyChangedCallback(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			if (!object.Equals(e.NewValue, e.OldValue))
			{
				(d as RaUnitNumberBox).SyncUnit();
			}
		}
		/// <summary>
		/// An empty or null Unit collapses the label so it takes no space.
		/// </summary>
		private void SyncUnit()
		{
			if (string.IsNullOrEmpty(Unit))
			{
				labelUnit.Visibility = Visibility.Collapsed;
				labelUnit.Content = "";
			}
			else
			{
				labelUnit.Content = Unit;
				labelUnit.Visibility = Visibility.Visible;
			}
		}

		#endregion properties

		#region private methods

		#region parse text
		private bool TryParseDecimal(string text, out decimal? result)
		{
			result = default(decimal?);

			// Null text, or text made only of an optional minus, dots and (unless Decimals is 0) a
			// trailing comma, counts as no number: null when empties are allowed, otherwise zero.
			// This lets the user clear the box or start with a sign without the edit being
			// reverted.
			if (null == text || Regex.IsMatch(text, Decimals == 0 ? "^-?\\.*$" : "^-?\\.*,?$"))
			{
				result = AllowEmptyValue ? (decimal?)null : default(decimal);
				return true;
			}

			string text2 = text;
			while (text2.StartsWith("."))
			{
				text2 = text2.Substring(1);
			}

			// With Decimals 0 the text must be a whole number in int range, so a fractional part
			// or a magnitude beyond int is rejected.
			if (Decimals == 0)
			{
				int intValue;
				if (int.TryParse(text2, NumberStyles.AllowThousands | NumberStyles.AllowLeadingSign | NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite, CultureInfo.CurrentCulture, out intValue))
				{
					result = intValue;
					return true;
				}
				return false;
			}

			decimal decimalValue;
			if (decimal.TryParse(text2, out decimalValue))
			{
				if (null != Decimals)
				{
					// Counts the digits after the first comma; more than Decimals rejects the
					// edit, e.g. "1,234" with Decimals 2.
					string pattern = ",(?<decimals>\\d*)";
					Match decimalsMatch = Regex.Match(text2, pattern);
					if (decimalsMatch.Success && decimalsMatch.Groups["decimals"].Length > Decimals)
					{
						return false;
					}
				}
				result = decimalValue;
				return true;
			}

			return false;
		}

		private bool IsTextValid()
		{
			decimal? result;
			return TryParseDecimal(PART_textBox.Text, out result);
		}
		#endregion parse text

		#region check input string
		private void PART_textBox_TextChanged(object sender, TextChangedEventArgs e)
		{
			// Text set by SyncText or other code while the box lacks keyboard focus is not
			// validated here.
			if (!PART_textBox.IsKeyboardFocused)
				return;

			if (IsTextValid())
			{
				_lastValid = PART_textBox.Text;
				decimal? newValue;
				if (TryParseDecimal(_lastValid, out newValue))
				{
					decimal? oldValue = Value;
					decimal? effectiveValue = GetEffectiveValue(newValue);
					// Only input that needs neither rounding nor clamping is committed while
					// typing; e.g. with MinValue 10, typing 5 keeps the text but leaves Value
					// alone until LostFocus clamps it to 10.
					if (effectiveValue == newValue || (null == newValue && !AllowEmptyValue))
					{
						CoerceAndSetValue(effectiveValue);
					}
				}
			}
			else
			{
				// Setting Text here raises TextChanged again with the last valid text, which
				// passes the check and is kept.
				PART_textBox.Text = _lastValid;
				PART_textBox.Select(_lastSelectionStart, _lastSelectionLength);
				e.Handled = true;
			}
		}

		/// <summary>
		/// Example with Decimals 1 and MinValue 0.25: input 0.14 rounds to 0.1, which is below the
		/// minimum, so 0.25 snapped up to the grid gives 0.3. Bounds are snapped inward so the
		/// returned value has at most Decimals digits.
		/// </summary>
		private decimal? GetEffectiveValue(decimal? input)
		{
			decimal? value = AllowEmptyValue ? input : (decimal?)(input ?? 0m);

			if (null != value)
			{
				if (null != Decimals)
				{
					value = decimal.Round((decimal)value, (int)Decimals, MidpointRounding.AwayFromZero);
				}

				if (null != MinValue && value < MinValue)
				{
					return null != Decimals ? DecimalCeiling((decimal)MinValue, (int)Decimals) : MinValue;
				}

				if (null != MaxValue && value > MaxValue)
				{
					return null != Decimals ? DecimalFloor((decimal)MaxValue, (int)Decimals) : MaxValue;
				}
			}
			return value;
		}

		#endregion check input string

		#region update value property
		/// <summary>
		/// Commits the last accepted text, coerced, then rewrites the text in the current format;
		/// rejected edits never reach here because they were already reverted.
		/// </summary>
		private void PART_textBox_LostFocus(object sender, System.Windows.RoutedEventArgs e)
		{
			decimal? newValue;
			TryParseDecimal(_lastValid, out newValue);
			CoerceAndSetValue(newValue);
			SyncText();
		}
		/// <summary>
		/// Compares against the value before the set, so ValueChanged fires once per real change
		/// and not when coercion leaves Value as it was.
		/// </summary>
		private void CoerceAndSetValue(decimal? input)
		{
			decimal? oldValue = Value;
			Value = GetEffectiveValue(input);
			if (oldValue != Value)
			{
				OnValueChanged();
			}
		}
		#endregion update value property

		#region text selection
		private void PART_textBox_GotFocus(object sender, System.Windows.RoutedEventArgs e)
		{
			// Sets the revert baseline to the text shown when editing begins.
			_lastValid = PART_textBox.Text;
		}
		private void PART_textBox_SelectionChanged(object sender, System.Windows.RoutedEventArgs e)
		{
			_lastSelectionStart = PART_textBox.SelectionStart;
			_lastSelectionLength = PART_textBox.SelectionLength;
		}
		#endregion text selection

		#region set ciaruct focus
		/// <summary>
		/// Clicking the unit label moves focus into the text box; the event is marked handled only
		/// if focusing succeeded.
		/// </summary>
		private void LabelUnit_MouseDown(object sender, MouseButtonEventArgs e)
		{
			if (!e.Handled)
			{
				bool focused = PART_textBox.Focus();
				e.Handled = focused;
			}
		}

		protected override void OnGotFocus(RoutedEventArgs e)
		{
			base.OnGotFocus(e);
			PART_textBox.Focus();
		}

		private void PART_textBox_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
		{
			if (SelectAllOnGotFocus)
			{
				PART_textBox.SelectAll();
			}
		}

		/// <summary>
		/// With SelectAllOnGotFocus, the first click only focuses the box and is swallowed, so the
		/// caret placement of the click does not undo the select-all done on keyboard focus.
		/// </summary>
		private void PART_textBox_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
		{
			if (SelectAllOnGotFocus && !PART_textBox.IsKeyboardFocusWithin)
			{
				PART_textBox.Focus();
				e.Handled = true;
			}
		}

		#endregion set ciaruct focus

		#endregion private methods
	}
}
