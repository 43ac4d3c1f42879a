/*
 * Represents a physical length as a decimal count of millimeters, rounded to ten decimal places
 * whenever a value is built. Constructors and From factories take inches, points, twips, document
 * units or millimeters and convert them to millimeters through a table of fixed factors. The
 * getters convert back out through the same table. Arithmetic operators work on the stored
 * millimeter value and send each result through the rounding constructor again. Comparisons and
 * equality compare the stored decimals exactly, so lengths built by different routes are equal
 * when they agree to ten places.
 */
using System;
using System.Collections.Generic;

namespace Selvolio.Common.Document.Core
{
	/// <summary>
	/// Implements a length including a length unit for the conversion between the individual length units
	/// The internal length unit is in millimeters.
	/// </summary>
	public struct Length : IComparable<Length>, IEquatable<Length>
	{

        // ReSharper disable InconsistentNaming
        #region Length definitions

        /// <summary>
		/// A length of 0 document units.
		/// </summary>
		public static Length Zero { get; } = new Length(0);

        /// <summary>
        /// 1 Micron
        /// </summary>
        public static Length Micron { get; } = new Length(0.001m);

        /// <summary>
        /// A length of 1 millimeter.
		/// </summary>
		public static Length Millimeter { get; } = new Length(1);

		/// <summary>
		/// A length of 1 nano.
		/// </summary>
		public static Length Nano { get; } = new Length(0.000001m);

        /// <summary>
        /// A length of 1 kilometer.
        /// </summary>
	    public static Length Kilometer { get; } = new Length(1000000.0m);

        /// <summary>
        /// A length of 1 centimeter.
        /// </summary>
		public static Length Centimeter { get; } = new Length(10);

		/// <summary>
		/// The height of A4 format
		/// </summary>
		public static Length A4Height { get; } = new Length(297);

		/// <summary>
		/// The width of an A4 format
		/// </summary>
		public static Length A4Width { get; } = new Length(210);

        /// <summary>
        /// An epsilon
        /// </summary>
        public static Length Eps { get; } = new Length(0.0000000001M);

        #endregion // Length definitions
        // ReSharper restore InconsistentNaming

        #region Conversion rates

        const LengthUnit _internalUnit = LengthUnit.Millimeter;

	    /// <summary>
	    /// Because every stored value is rounded to this many places, the smallest nonzero length
	    /// is 0.0000000001 mm, which is exactly Eps.
	    /// </summary>
	    const int _decimalPlacesToRound = 10;

        /// <summary>
        /// The factors define a document unit as 1/300 inch, alongside 25.4 mm, 72 points and 1440
        /// twips per inch; the other entries are decimal approximations of ratios of these, and
        /// their tail error lies far below the ten places kept on construction.
        /// </summary>
        private static readonly decimal _inchToDocument = 300;
        private static readonly decimal _inchToMillimeter = 25.4m;
        private static readonly decimal _inchToPoint = 72;
        private static readonly decimal _inchToTwip = 1440;
        private static readonly decimal _documentToInch = 0.0033333333333333333333333333M;
        private static readonly decimal _documentToMillimeter = 0.0846666666666666666666666667m;
        private static readonly decimal _documentToPoint = 0.24M;
        private static readonly decimal _documentToTwip = 4.7999999999999999999999999520M;
        private static readonly decimal _millimeterToDocument = 11.811023622047244094488188976M;
	    private static readonly decimal _millimeterToInch = 0.039370078740157480314960629921M;
		private static readonly decimal _millimeterToPoint = 2.8346456692913385826771653543M;
		private static readonly decimal _millimeterToTwip = 56.692913385826771653543307056M;
		private static readonly decimal _pointToDocument = 4.1666666666666666666666666667m;
        private static readonly decimal _pointToInch = 0.0138888888888888888888888889m;
		private static readonly decimal _pointToMillimeter = 0.3527777777777777777777777778m;
		private static readonly decimal _pointToTwip = 20.000000000000000000000000016m;
        private static readonly decimal _twipToDocument = 0.2083333333333333333333333200m;
        private static readonly decimal _twipToInch = 0.0006944444444444444444444444M;
		private static readonly decimal _twipToMillimeter = 0.0176388888888888888888888878M;
		private static readonly decimal _twipToPoint = 0.0499999999999999999999999968M;
        #endregion // Conversion rates

        #region Construction

        /// <summary>
        /// Casting a double to decimal throws OverflowException for NaN, infinities and magnitudes
        /// outside decimal's range.
        /// </summary>
        public Length(double inLengthUnit, LengthUnit unit)
            : this((decimal)inLengthUnit, unit)
        {
        }

	    public Length(int inLengthUnit, LengthUnit unit)
            : this((decimal)inLengthUnit, unit)
        {
        }

        /// <summary>
        /// Takes a value already in millimeters; the operators use it so each result is rounded
        /// again, e.g. Millimeter / 3 stores 0.3333333333, and multiplying that by 3 gives
        /// 0.9999999999, not Millimeter.
        /// </summary>
        private Length(decimal valueInInternalUnit)
	    {
		    // Math.Round without a mode uses banker's rounding, so a tie at the eleventh place
		    // goes to the even tenth digit.
		    _value = Math.Round(valueInInternalUnit, _decimalPlacesToRound);
	    }

	    public Length(decimal inLengthUnit, LengthUnit unit)
		{
			// Converts to millimeters and then rounds: 72 points times 0.3527777…8 comes out a
			// hair above 25.4, and rounding to ten places leaves exactly 25.4.
			_value = Math.Round(Convert(inLengthUnit, unit, _internalUnit), _decimalPlacesToRound);
		}

		/// <summary>
		/// The double overloads cast to decimal and then share the decimal overloads' conversion
		/// and rounding.
		/// </summary>
		public static Length FromMillimeter(double value)
		{
			return FromMillimeter((decimal)value);
		}

		public static Length FromInch(double value)
		{
			return FromInch((decimal) value);
		}

		public static Length FromDocument(double value)
		{
			return FromDocument((decimal) value);
		}

		public static Length FromPoint(double value)
		{
			return FromPoint((decimal) value);
		}

		public static Length FromTwip(double value)
		{
			return FromTwip((decimal) value);
		}

		/// <summary>
		/// The int overloads widen exactly to decimal, so only conversion and rounding affect their
		/// result.
		/// </summary>
		public static Length FromMillimeter(int value)
		{
			return FromMillimeter((decimal)value);
		}

		public static Length FromInch(int value)
		{
			return FromInch((decimal)value);
		}

		public static Length FromDocument(int value)
		{
			return FromDocument((decimal)value);
		}

		public static Length FromPoint(int value)
		{
			return FromPoint((decimal)value);
		}

		public static Length FromTwip(int value)
		{
			return FromTwip((decimal)value);
		}

		/// <summary>
		/// FromMillimeter uses no factor because Convert returns the input unchanged when source
		/// and target unit match.
		/// </summary>
		public static Length FromMillimeter(decimal value)
		{
			return new Length(value, LengthUnit.Millimeter);
		}

		public static Length FromInch(decimal value)
		{
			return new Length(value, LengthUnit.Inch);
		}

		public static Length FromDocument(decimal value)
		{
			return new Length(value, LengthUnit.Document);
		}

		public static Length FromPoint(decimal value)
		{
			return new Length(value, LengthUnit.Point);
		}

		public static Length FromTwip(decimal value)
		{
			return new Length(value, LengthUnit.Twip);
		}
        #endregion // Construction

        #region Getter

        /// <summary>
        /// Unit getters convert the stored millimeters on each call and do not round, so their
        /// results can carry the factors' residue in trailing digits.
        /// </summary>
        public decimal InDocument => GetValue(LengthUnit.Document);

        public decimal InInch => GetValue(LengthUnit.Inch);

        public decimal InMillimeter => _value;

        public decimal InPoint => GetValue(LengthUnit.Point);

        public decimal InTwip => GetValue(LengthUnit.Twip);

        /// <summary>
        /// Negative values are negated through the unary minus operator; zero and positive values
        /// are returned as they are.
        /// </summary>
        public Length Abs => _value < 0m ? -this : this;

        /// <summary>
        /// Converts from millimeters directly rather than from _internalUnit, so this method and
        /// InMillimeter assume millimeter storage on their own.
        /// </summary>
        public decimal GetValue(LengthUnit unit)
	    {
			return Convert(_value, LengthUnit.Millimeter, unit);
	    }

        #endregion // Getter

        #region Converters

        /// <summary>
        /// Multiplies by one factor looked up for the unit pair; equal units skip the lookup and
        /// return the input untouched.
        /// </summary>
        private static decimal Convert(decimal originalValue, LengthUnit unitFrom, LengthUnit unitTo)
        {
            if (unitFrom == unitTo)
            {
                return originalValue;
            }

            return originalValue * ConversionFactor(unitFrom, unitTo);
        }

        /// <summary>
        /// Two-level switch over source unit, then target unit; any unit outside the five handled
        /// ones throws NotSupportedException instead of yielding a factor.
        /// </summary>
        static decimal ConversionFactor(LengthUnit unitFrom, LengthUnit unitTo)
		{
		    if (unitFrom == unitTo)
		    {
			    return 1.0m;
		    }

			switch (unitFrom)
			{
				case LengthUnit.Document:
					switch (unitTo)
					{
						case LengthUnit.Inch:
							return _documentToInch;
						case LengthUnit.Millimeter:
							return _documentToMillimeter;
						case LengthUnit.Point:
							return _documentToPoint;
						case LengthUnit.Twip:
							return _documentToTwip;
						default:
							throw new NotSupportedException();
					}
				case LengthUnit.Inch:
					switch (unitTo)
					{
						case LengthUnit.Document:
							return _inchToDocument;
						case LengthUnit.Millimeter:
							return _inchToMillimeter;
						case LengthUnit.Point:
							return _inchToPoint;
						case LengthUnit.Twip:
							return _inchToTwip;
						default:
							throw new NotSupportedException();
					}
				case LengthUnit.Millimeter:
					switch (unitTo)
					{
						case LengthUnit.Document:
							return _millimeterToDocument;
						case LengthUnit.Inch:
							return _millimeterToInch;
						case LengthUnit.Point:
							return _millimeterToPoint;
						case LengthUnit.Twip:
							return _millimeterToTwip;
						default:
							throw new NotSupportedException();
					}
				case LengthUnit.Point:
					switch (unitTo)
					{
						case LengthUnit.Document:
							return _pointToDocument;
						case LengthUnit.Inch:
							return _pointToInch;
						case LengthUnit.Millimeter:
							return _pointToMillimeter;
						case LengthUnit.Twip:
							return _pointToTwip;
						default:
							throw new NotSupportedException();
					}
				case LengthUnit.Twip:
					switch (unitTo)
					{
						case LengthUnit.Millimeter:
							return _twipToMillimeter;
						case LengthUnit.Inch:
							return _twipToInch;
						case LengthUnit.Point:
							return _twipToPoint;
						case LengthUnit.Document:
							return _twipToDocument;
						default:
							throw new NotSupportedException();
					}
				default:
					throw new NotSupportedException();
			}
		}

	    #endregion // Converters

	    #region Operators
        public int CompareTo(Length other)
        {
            // Orders by the stored decimals with the default decimal comparer, which agrees with
            // the relational operators below.
            return _doubleComparer.Compare(_value, other._value);
        }

        public bool Equals(Length other)
        {
            // Exact decimal equality on the rounded value; 1.0 mm and 1.00 mm are equal because
            // decimal comparison ignores scale.
            return _value == other._value;
        }

        public static bool operator <(Length x, Length y)
        {
            return x._value < y._value;
        }

        public static bool operator >(Length x, Length y)
        {
            return x._value > y._value;
        }

        public static bool operator <=(Length x, Length y)
        {
            return x._value <= y._value;
        }

        public static bool operator >=(Length x, Length y)
        {
            return x._value >= y._value;
        }

        public static bool operator ==(Length x, Length y)
        {
            return x._value == y._value;
        }

        public static bool operator !=(Length x, Length y)
        {
            return !(x == y);
        }

        public static Length operator +(Length summand1, Length summand2)
        {
            // Sums pass through the rounding constructor; adding two values already rounded to ten
            // places produces no extra digits, so the rounding only matters near decimal's
            // precision limit.
            return new Length(summand1._value + summand2._value);
        }

	    public static Length operator -(Length minuend, Length subtraend)
        {
            return new Length(minuend._value - subtraend._value);
        }

	    public static Length operator -(Length length)
        {
            return new Length(-length._value);
        }

		public static Length operator +(Length length)
        {
            return length;
        }

        public static Length operator /(Length dividend, double divisor)
        {
            return dividend / (decimal)divisor;
        }

        public static Length operator /(Length dividend, int divisor)
        {
            return dividend / (decimal)divisor;
        }

        /// <summary>
        /// The explicit check throws ArithmeticException with its own message when the divisor is
        /// zero; any other quotient is rounded to ten places by the constructor.
        /// </summary>
        public static Length operator /(Length dividend, decimal divisor)
        {
            // ReSharper disable once CompareOfFloatsByEqualityOperator // This is wanted. An exception shall be thrown if the divisor is zero.
            if (divisor == 0)
            {
                throw new ArithmeticException("Divison by zero is prohibited");
            }
            return new Length(dividend._value / divisor);
        }

        /// <summary>
        /// Returns the unitless ratio of the two lengths without rounding; e.g. Centimeter /
        /// Millimeter is 10.
        /// </summary>
        public static decimal operator /(Length dividend, Length divisor)
        {
            // ReSharper disable once CompareOfFloatsByEqualityOperator // This is wanted. An exception shall be thrown if the divisor is zero.
            if (divisor._value == 0)
            {
                throw new ArithmeticException("Divison by zero is prohibited");
            }
            return dividend._value / divisor._value;
        }

        /// <summary>
        /// The double factor is cast to decimal, so NaN or infinity throws OverflowException as in
        /// the double constructor.
        /// </summary>
        public static Length operator *(Length factorLength, double factorDouble)
        {
            return factorLength * (decimal)factorDouble;
        }

        public static Length operator *(Length factorLength, int factorInt)
        {
            return factorLength * (decimal)factorInt;
        }

        public static Length operator *(Length factorLength, decimal factorDecimal)
        {
            return new Length(factorLength._value * factorDecimal);
        }

        /// <summary>
        /// The factor-first forms delegate to or mirror the length-first ones, so both operand
        /// orders round identically.
        /// </summary>
        public static Length operator *(double factorDouble, Length factorLength)
        {
            return factorLength * factorDouble;
        }

        public static Length operator *(int factorInt, Length factorLength)
        {
            return factorLength * (decimal)factorInt;
        }

        public static Length operator *(decimal factorDecimal, Length factorLength)
        {
            return new Length(factorLength._value * factorDecimal);
        }

	    #endregion // Operators

	    #region Methods

        /// <summary>
        /// Formats with the current culture followed by " mm"; decimal keeps its scale, so trailing
        /// zeros left by rounding may appear, e.g. "25.4000000000 mm".
        /// </summary>
        public override string ToString()
        {
            return string.Format("{0} mm", _value);
        }

        public override bool Equals(object obj)
        {
            if (obj is Length)
            {
                var length = (Length)obj;
                return this.Equals(length);
            }
            return false;
        }

        public override int GetHashCode()
        {
            // The hash comes from the same stored decimal that Equals compares, so equal lengths
            // hash alike.
            return _value.GetHashCode();
        }

        #endregion // Methods

        #region Helpers

        public static Length Max(Length length1, Length length2)
        {
            // On a tie the first argument is returned; Min behaves the same way.
            return length1 >= length2 ? length1 : length2;
        }

        public static Length Min(Length length1, Length length2)
        {
            return length1 <= length2 ? length1 : length2;
        }

        #endregion // Helpers

        /// <summary>
        /// Stored length in millimeters, rounded to ten places by every constructor; a default
        /// Length holds zero.
        /// </summary>
        readonly decimal _value;


        static readonly IComparer<decimal> _doubleComparer = Comparer<decimal>.Default;
    }
}
