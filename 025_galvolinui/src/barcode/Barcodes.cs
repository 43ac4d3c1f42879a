using System;
using System.Drawing;
using ZXing;
using ZXing.Common;

namespace galvolin.ui.barcode
{
	/// <summary>Draws bar codes as bitmaps through ZXing.Net; scale is the width of one module in pixels.</summary>
	internal static class BarcodeBitmap
	{
		internal static Bitmap Encode(BarcodeFormat format, string content, int scale, int height, int margin)
		{
			BarcodeWriter writer = new BarcodeWriter
			{
				Format = format,
				Options = new EncodingOptions { Height = height * Math.Max(1, scale), Margin = margin, PureBarcode = false }
			};
			BitMatrix matrix = writer.Encode(content);
			writer.Options.Width = matrix.Width * Math.Max(1, scale);
			return writer.Write(content);
		}
	}

	/// <summary>EAN-13: 12 digits (the check digit is added) or 13 digits with a valid check digit.</summary>
	public class EAN13
	{
		/// <summary>Lower bars, for narrow cells.</summary>
		public bool SmallFormat;

		public Bitmap Encode(string content, int scale)
		{
			return BarcodeBitmap.Encode(BarcodeFormat.EAN_13, content, scale, SmallFormat ? 20 : 40, 5);
		}
	}

	/// <summary>EAN-8: 7 digits (the check digit is added) or 8 digits with a valid check digit.</summary>
	public class EAN8
	{
		public bool SmallFormat;

		public Bitmap Encode(string content, int scale)
		{
			return BarcodeBitmap.Encode(BarcodeFormat.EAN_8, content, scale, SmallFormat ? 20 : 40, 5);
		}
	}

	/// <summary>Data Matrix (ECC 200) of a text.</summary>
	public class DataMatrix
	{
		private readonly string _content;

		public DataMatrix(string content)
		{
			_content = content;
		}

		public Bitmap Encode(int scale)
		{
			BarcodeWriter writer = new BarcodeWriter { Format = BarcodeFormat.DATA_MATRIX, Options = new EncodingOptions { Margin = 1 } };
			BitMatrix matrix = writer.Encode(_content);
			writer.Options.Width = matrix.Width * Math.Max(1, scale);
			writer.Options.Height = matrix.Height * Math.Max(1, scale);
			return writer.Write(_content);
		}
	}
}

namespace galvolin.ui.barcode
{
	/// <summary>Code 128 bar codes (through ZXing.Net, which picks the code set itself).</summary>
	public static class Code128Rendering
	{
		/// <summary>
		/// The bar code of a text; weight is the width of the narrowest bar in pixels, and the
		/// quiet zone adds ten modules on either side.
		/// </summary>
		public static Image MakeBarcodeImage(string codeSet, string text, int weight, bool addQuietZone)
		{
			return BarcodeBitmap.Encode(BarcodeFormat.CODE_128, text, weight, 50, addQuietZone ? 10 : 0);
		}
	}
}
