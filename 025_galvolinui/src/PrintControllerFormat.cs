/*
 * Lists the image formats that ImageFormat exposes as static properties, each with its property
 * name and the installed encoder for it. Instances come only from Formats, which builds the whole
 * array again on each access.
 */
using System;
using System.Drawing.Imaging;
using System.Collections;
using System.Reflection;

namespace galvolin.ui
{
	public class PrintControllerFormat
	{
		private string _Name = string.Empty;
		private System.Drawing.Imaging.ImageFormat _Format;
		private System.Drawing.Imaging.ImageCodecInfo _Codec;

		public string Name
		{
			get
			{
				return _Name;
			}
		}

		public System.Drawing.Imaging.ImageFormat Format
		{
			get
			{
				return _Format;
			}
		}

		public System.Drawing.Imaging.ImageCodecInfo Codec
		{
			get
			{
				return _Codec;
			}
		}

		private PrintControllerFormat()
		{
		}

		public static PrintControllerFormat[] Formats
		{
			get
			{
				ArrayList temp = new ArrayList();
				Type type = typeof(System.Drawing.Imaging.ImageFormat);
				PropertyInfo[] props = type.GetProperties(BindingFlags.Static | BindingFlags.Public);
				foreach (PropertyInfo prop in props)
				{
					// Only properties of type ImageFormat are taken, such as Png or Jpeg.
					if (prop.PropertyType == type)
					{
						PrintControllerFormat x = new PrintControllerFormat();
						x._Name = prop.Name;
						x._Format = (System.Drawing.Imaging.ImageFormat)prop.GetValue(null, null);
						// Codec stays null for formats with no installed encoder.
						x._Codec = GetImageCodecInfo(x._Format);
						temp.Add(x);
					}
				}
				PrintControllerFormat[] all = new PrintControllerFormat[temp.Count];
				temp.CopyTo(all);
				return all;
			}
		}

		/// <summary>
		/// Returns the first encoder whose FormatID equals the format's Guid, or null when none
		/// matches.
		/// </summary>
		public static ImageCodecInfo GetImageCodecInfo(ImageFormat format)
		{
			ImageCodecInfo[] codecs = ImageCodecInfo.GetImageEncoders();
			foreach (ImageCodecInfo codec in codecs)
			{
				if (codec.FormatID == format.Guid)
				{
					return codec;
				}
			}
			// Ooops, we didnt find that encoder in our list
			return null;
		}
	}
}
