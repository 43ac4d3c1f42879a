using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;
using galvolin.common.contracts;
using galvolin.common.ramain;

namespace galvolin.ui
{
	/// <summary>
	/// Settings, colours and fonts shared by all controls of this library.
	/// </summary>
	public static class UIGlobalVars
	{
		/// <summary>This assembly, for its version and embedded resources.</summary>
		public static readonly Assembly mAssembly = typeof(UIGlobalVars).Assembly;

		/// <summary>Set by the program once its settings are loaded; column widths are measured only then.</summary>
		public static bool iIsInit = false;
		/// <summary>Buttons show their text instead of icons.</summary>
		public static bool useTextNotIcons = false;
		/// <summary>Touch/mobile layout: maximised dialogs, larger rows, number pad.</summary>
		public static bool parameter_137_p = false;
		public static bool ismobileview = false;
		/// <summary>Justified form text is drawn by the HTML renderer.</summary>
		public static bool UseHTMLRenderer = false;

		public static string AN_CLOUD = "An Cloud";
		public static string AN_CLOUD_TOOLTIP = "An die Cloud senden";

		public static Color DefaultBorderColor = Color.FromArgb(127, 157, 185);
		public static Color DefaultBorderColorDark = Color.FromArgb(0, 60, 116);
		public static Color DefaultHoverLight = Color.FromArgb(255, 238, 194);
		public static Color DefaultDisabledBGColor = SystemColors.Control;
		public static Color BGTaskPane = Color.FromArgb(214, 223, 247);
		public static Color BGTaskPanePanel = Color.FromArgb(239, 243, 255);
		public static Brush DefaultCheckedBrush = new SolidBrush(Color.FromArgb(225, 230, 232));
		public static Brush WarningBrush = new SolidBrush(Color.FromArgb(255, 200, 200));
		public static Brush WarningBrushSelected = new SolidBrush(Color.FromArgb(255, 120, 120));

		public static Font fontButton = new Font("Microsoft Sans Serif", 8.25f);
		public static Font DefaultTitleFont = new Font("Arial", 12f, FontStyle.Bold);
		public static Font DefaultFooterFont = new Font("Arial", 8f);

		/// <summary>The data is kept in the SQL database (conversion state iSQL).</summary>
		public static bool isSQL
		{
			get { return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.iSQL); }
		}

		/// <summary>Digits of the running number of a file number: 5, or 6 for SQL with "G" in setting 697.</summary>
		public static int NumberOfDigitsCaseFileRecordNr
		{
			get { return isSQL && RARuntime.Instance.get_RADat(697).Contains("G") ? 6 : 5; }
		}

		/// <summary>
		/// Splits a path: returns the file name, sets the folder (with trailing backslash) and the
		/// extension.
		/// </summary>
		public static string SplitFile(string path, ref string folder, ref string extension)
		{
			path = path ?? "";
			int pos = Math.Max(path.LastIndexOf('\\'), path.LastIndexOf('/'));
			folder = pos >= 0 ? path.Substring(0, pos + 1) : "";
			string name = path.Substring(pos + 1);
			int dot = name.LastIndexOf('.');
			extension = dot >= 0 ? name.Substring(dot + 1) : "";
			return name;
		}

		public static List<string> GetPrinterList()
		{
			List<string> list = new List<string>();
			foreach (string printer in PrinterSettings.InstalledPrinters)
				list.Add(printer);
			return list;
		}

		/// <summary>The paper sources (trays) of a printer.</summary>
		public static List<string> GetTrayList(string printerName)
		{
			List<string> list = new List<string>();
			PrinterSettings settings = new PrinterSettings();
			if (!string.IsNullOrEmpty(printerName))
				settings.PrinterName = printerName;
			if (settings.IsValid)
			{
				foreach (PaperSource source in settings.PaperSources)
					list.Add(source.SourceName);
			}
			return list;
		}
	}

	/// <summary>Brushes of the system and named colours, shared so that none is created per paint.</summary>
	public static class UIBrushes
	{
		public static readonly SolidBrush AliceBlue = new SolidBrush(Color.AliceBlue);
		public static readonly SolidBrush Black = new SolidBrush(Color.Black);
		public static readonly SolidBrush Blue = new SolidBrush(Color.Blue);
		public static readonly SolidBrush LightGray = new SolidBrush(Color.LightGray);
		public static readonly SolidBrush Red = new SolidBrush(Color.Red);
		public static readonly SolidBrush White = new SolidBrush(Color.White);
		public static readonly SolidBrush Control = new SolidBrush(SystemColors.Control);
		public static readonly SolidBrush Highlight = new SolidBrush(SystemColors.Highlight);
		public static readonly SolidBrush HighlightText = new SolidBrush(SystemColors.HighlightText);
		public static readonly SolidBrush MenuHighlight = new SolidBrush(SystemColors.MenuHighlight);
		public static readonly SolidBrush Window = new SolidBrush(SystemColors.Window);
		public static readonly SolidBrush WindowText = new SolidBrush(SystemColors.WindowText);
	}
}
