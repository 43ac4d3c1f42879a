/*
 * Recolors the icon bitmap by overwriting the color channels of most pixels with one chosen color,
 * and provides small one-way converters for doubles, ranges and booleans. The colorizer copies the
 * source frame into a byte array, rewrites it pixel by pixel, and writes it into a new Bgra32
 * bitmap with the source size and DPI. Alpha is never changed, so the icon keeps its shape and
 * only its tint changes. None of the converters supports ConvertBack.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;


namespace Selvolio.Shared.View.Converters
{
    /// <summary>
    /// Recolors a bitmap frame with the given color.
    ///
    ///     - Opaque white pixels are left unchanged.
    ///     - Semi-transparent gray pixels (other than black) are left unchanged.
    /// </summary>
	public class BitmapImageColorizer : IMultiValueConverter
	{
        public object Convert (object[] values, Type targetType, object parameter, CultureInfo culture) 
        {
            // values[0] must be the source frame and values[1] the target Color.
            Color newColor = (Color) values [1];
            
            BitmapFrame source = values [0] as BitmapFrame; // Icon BitmapFrame for the selected property
            
            // The buffer holds four bytes per pixel, and the stride is width*4. Each pixel is read
            // in the order blue, green, red, alpha, which matches the Bgra32 format the result is
            // written in.
            Byte[] bytes = new Byte[source.PixelWidth * source.PixelHeight * 4];
            source.CopyPixels (bytes, source.PixelWidth * 4, 0);

            for (int i = 0; i < (bytes.Length / 4); i++)
            {
                byte b = bytes [(i * 4) + 0];
                byte g = bytes [(i * 4) + 1];
                byte r = bytes [(i * 4) + 2];
                byte a = bytes [(i * 4) + 3];

                // Opaque white (255,255,255,255) fails this test and is kept as is. Every other
                // pixel, including fully transparent ones, goes on to the next check.
                if (r != 255 || g != 255 || b != 255 || a != 255)   
                {
                    // A semi-transparent non-black gray is skipped. For example,
                    // (200,200,200,a=128) stays gray, while (0,0,0,a=128) or (10,20,30,a=128) is
                    // recolored and keeps its alpha of 128.
                    if (a != 0 && a != 255)
                    {
                        if (r == g && g == b && r != 0)
                        {
                            continue;
                        }
                    }

                    r = newColor.R;
                    g = newColor.G;
                    b = newColor.B;

                    bytes [(i * 4) + 2] = r;
                    bytes [(i * 4) + 1] = g;
                    bytes [(i * 4) + 0] = b;
                }
            }

            // A new bitmap is returned each time, and the source frame is left untouched.
            var writableBitmap = new WriteableBitmap (source.PixelWidth, source.PixelHeight, source.DpiX, source.DpiY, PixelFormats.Bgra32, null);
            writableBitmap.WritePixels (new Int32Rect (0, 0, source.PixelWidth, source.PixelHeight), bytes, source.PixelWidth * 4, 0);

            return writableBitmap;
        }

        public object[] ConvertBack (object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException ();
        }
    }

    /// <summary>
    /// This converter takes a double value and transforms into a string.
    /// 
    /// paramenter can override it with a format as "0.0"
    /// </summary>
    [ValueConversion (typeof (double), typeof (string))]
	public class DoubleToStringConverter : IValueConverter
	{
		public object Convert (object value, Type targetType, object parameter, CultureInfo culture)
		{
			// A null value gives an empty string, and any non-double value gives its own ToString.
			if (value == null)
			{
				return string.Empty;
			}
			if ((value is double) == false)
			{
				return value.ToString ();
			}
			var number = (double)value;
			if (parameter is string)
			{
				// A string parameter is used as a .NET format with the thread's current culture,
				// not the culture argument. For example, 3.14159 with "0.0" gives "3.1".
				return number.ToString ((string)parameter);
			}
			return number.ToString ();
		}
		public object ConvertBack (object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}


	/// <summary>
	/// Parses any value's text as a double and clamps it to [MinValue, MaxValue], which default to
	/// the full double range. With Min=0 and Max=10, "12.5" gives 10, "-3" gives 0, and "7" gives
	/// 7.
	/// </summary>
	[ValueConversion(typeof(object), typeof(double))]
	public class DoubleMinMaxConverter : IValueConverter
	{
		public double MinValue { get; set; }
		public double MaxValue { get; set; }

		public DoubleMinMaxConverter ()
		{
			MinValue = double.MinValue;
			MaxValue = double.MaxValue;
		}
		
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			if (value == null)
			{
				return 0.0;
			}
			
			double voltage;
			// Null or unparseable input returns 0.0 without clamping.
			if (double.TryParse(value.ToString(), out voltage) == false)
			{
				return 0.0;
			}

			if (voltage < MinValue)
			{
				return MinValue;
			}
			return (voltage > MaxValue) ? MaxValue : voltage;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}

	public class BooleanToNotBooleanConverter : IValueConverter
	{
		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// The value must be a bool. The result is its negation.
			return (bool)value == false;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotImplementedException();
		}
	}
}
