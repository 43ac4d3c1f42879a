/*
 * Holds the application-wide visual theme as static state. A settings string chooses a theme name,
 * the name selects a style folder, and the Act structure receives built-in defaults followed by
 * overrides read from dimens.json in that folder. Setting Dat680 clears the cached theme name and
 * path and reloads Act, so controls that read Act afterwards see the new theme. Theme returns a
 * themed name only after IsTheme or the Dat680 setter has evaluated the string. The class also
 * locates standard button icons and scales them, optionally recoloring them, for a given button
 * height.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Text;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;
using talrevik.central.global.definitions;
namespace galvolin.ui;

public class Themes
{
    private static string _dat680;
    private static string _theme = "";
    private static string _theme_path = "";
    /// <summary>
    /// Sizes, colors and grid styling shared by the controls; the single live instance is Act.
    /// </summary>
    public struct Configuration
    {
        public int TopBarHeight;
        public int BottomBarHeight;
        public int ButtonWidth;
        public int ButtonWidthText;
        public int ButtonHeight;
        public int ImageButtonHeight;
        public Color BorderColor;
        public Color MouseDownBackColor;

        public Color BackColor;
        public Color ForeColor;
        public Color FontColor;
        public Brush BackBrush;
    
        public Color FocusColor;
        public Pen FocusPen;

        public Color IconColor;

        public Color GridBackColorTitleBar;
        public Color GridFontColorTitleBar;
        public string GridFontNameTitleBar;
        public int GridFontSizeTitleBar;
        public int GridLineHeightTitleBar;

        public Color GridBackColorEvenRow;
        public Color GridHorizontalLineColor;
        public Color GridVerticalLineColor;
    }

    public static string Dat680
    {
        get
        {
            // A non-empty placeholder is stored before loading, so a nested read of Dat680 during
            // read_config finds a value and does not start another load; the placeholder contains
            // no !Q, so IsTheme stays false.
            if (string.IsNullOrEmpty(_dat680))
            {
                _dat680 = "  ";
                read_config();
            }
            return _dat680;
        }
        set
        {
            // The flag is recomputed and both caches are cleared before read_config; without this,
            // the reload would reuse the previous theme's name and folder. Assigning an empty
            // value lets the getter substitute the placeholder and load once before this setter
            // loads again.
            _dat680 = value;
            _is_theme = Dat680.IndexOf("!Q") >= 0;
            _theme = "";
            _theme_path = "";
            read_config();
        }
    }

    private static bool? _is_theme;
    public static bool IsTheme
    {
        get
        {
            // Evaluated once and cached; after that it changes only through the Dat680 setter.
            if (!_is_theme.HasValue)
            {
                _is_theme = Dat680.IndexOf("!Q") >= 0;
            }
            return _is_theme == true;
        }
    }

    public static string Theme
    {
        get
        {
            // Before _is_theme has been evaluated this returns default, even when the string marks
            // a theme.
            if (_is_theme.HasValue && _is_theme == true)
            {
                if (string.IsNullOrEmpty(_theme))
                {
                    try
                    {
                        // The checks run from most to least specific because every code containing
                        // Q1, Q2 or Q3 also contains Q. For example, !Q2 skips Q1, matches Q2 and
                        // gives material.anthrazit.102, while a bare !Q ends at
                        // material.anthrazit.102.invert.
                        if (Dat680.IndexOf("Q1") >= 0)
                           _theme = "material";
                        else if (Dat680.IndexOf("Q2") >= 0)
                            _theme = "material.anthrazit.102";
                        else if (Dat680.IndexOf("Q3") >= 0)
                            _theme = "material.bw.invert";
                        else if (Dat680.IndexOf("Q") >= 0)
                            _theme = "material.anthrazit.102.invert";
                        else
                            _theme = "default";
                    }
                    catch
                    {
                    }
                }
                return _theme;
            }
            return "default";
        }
    }

    public static string ThemePath
    {
        get
        {
            // Cached until the Dat680 setter clears it; if it is first built while the theme still
            // resolves to default, it keeps pointing at the default folder.
            if (string.IsNullOrEmpty(_theme_path))
            {
                _theme_path = Path.Combine(RA.DatPath, @"stdDaten\Styles", Theme);
            }
            return _theme_path;
        }
    }

    /// <summary>
    /// A mutable static structure shared by all callers; read_config overwrites its fields in place
    /// on each reload.
    /// </summary>
    public static Configuration Act;

    public static string GetDefaultBitmapPath(XPButton.BtnStdType ButtonType)
    {
        string filename;
        // Themed folders keep icons directly under icons, preferring PNG and falling back to EMF,
        // and the EMF path is returned without checking that it exists. Unthemed icons come from
        // the 32x32 subfolder.
        if (IsTheme)
        {
            filename = ThemePath + @"\icons\" + ButtonType.ToString() + ".png";
            if (!File.Exists(filename))
            {
                filename = ThemePath + @"\icons\" + ButtonType.ToString() + ".Emf";
            }            
        }
        else
        {
            filename = ThemePath + @"\icons\32x32\" + ButtonType.ToString() + ".png";                 
        }

        return filename;
    }

    public static Bitmap ScaleImageToFit(int height, int vertical_padding, Bitmap theBitmap)
    {
        if (theBitmap == null) return null;
        // Heights map to fixed square sizes: below 26 gives 16, below 32 gives 20, below 40 gives
        // 26, and below 50 gives 32. A height of 36, for example, yields a 26 by 26 image, and
        // vertical_padding matters only from 50 upward.
        if (height < 26)
            theBitmap = new Bitmap(theBitmap, new Size(16, 16));
        else if (height < 32)
            theBitmap = new Bitmap(theBitmap, new Size(20, 20));
        else if (height < 40)
            theBitmap = new Bitmap(theBitmap, new Size(26, 26));
        else if (height < 50)
            theBitmap = new Bitmap(theBitmap, new Size(32, 32));
        else
        {
            // From 50 upward the icon fills the height minus the padding and a two-pixel margin,
            // so height 60 with padding 8 gives 50 by 50.
            int wh = height - vertical_padding - 2;
            theBitmap = new Bitmap(theBitmap, new Size(wh, wh));
        }
        // Recoloring runs only when the theme file set IconColor, because the defaults leave it as
        // Color.Empty.
        if(Act.IconColor!=Color.Empty) theBitmap = color(theBitmap);
        return theBitmap;
    }
    private static Bitmap color(Bitmap source)
    {
        // Works on a copy so the caller's bitmap stays unchanged; every pixel equal to the
        // top-left pixel's color becomes fully transparent.
        Bitmap bmp = new Bitmap(source);
        Color to_color = Color.FromArgb(0, 0, 0, 0);
        Color from_color = bmp.GetPixel(0, 0);
        for (int j = 0; j < bmp.Height; j++)
        {
            for (int i = 0; i < bmp.Width; i++)
            {
                Color col = bmp.GetPixel(i, j);
                if (col == from_color)
                {
                    bmp.SetPixel(i, j, to_color);
                }
            }
        }
        return bmp;
    }

    private static void set_config_defaults()
    {
        // Fixed sizes are set first, and the default theme case then widens both button widths to
        // 102.
        Act.TopBarHeight = 26;
        Act.BottomBarHeight = 36;
        Act.ButtonWidth = 68;
        Act.ButtonWidthText = 78;
        Act.ButtonHeight = 34;
        Act.ImageButtonHeight = 32;
        Act.IconColor = Color.Empty;
        switch (Theme)
        {
            case "material":
                Act.BorderColor = Color.White;
                Act.MouseDownBackColor = Color.White;
                Act.BackColor = Color.White;
                Act.ForeColor = Color.Black;
                break;
            case "material.anthrazit.102":
                Act.BorderColor = Color.White;
                Act.MouseDownBackColor = Color.White;
                Act.BackColor = Color.White;
                Act.ForeColor = Color.Black;
                break;
            case "material.bw.invert":
                Act.BorderColor = Color.Black;
                Act.MouseDownBackColor = Color.Black;
                Act.BackColor = Color.Black;
                Act.ForeColor = Color.White;
               break;
            case "material.anthrazit.102.invert":
                Act.BorderColor = Color.FromArgb(102, 102, 102);
                Act.MouseDownBackColor = Color.FromArgb(102, 102, 102);
                Act.BackColor = Color.FromArgb(102, 102, 102);
                Act.ForeColor = Color.Black;
                break;
            default: 
                Act.ButtonWidth = 102;
                Act.ButtonWidthText = 102;
                Act.BorderColor = UIGlobalVars.DefaultBorderColor;
                Act.MouseDownBackColor = UIGlobalVars.DefaultHoverLight;
                Act.BackColor = Color.White;
                Act.ForeColor = Color.Black;
                break;
        }
        // Font and grid title colors are derived here from the chosen colors, so a ForeColor or
        // BackColor given later in dimens.json does not carry over to them unless their own keys
        // are given too.
        Act.FontColor = Act.ForeColor;
        Act.GridBackColorTitleBar = Act.BackColor;
        Act.GridFontColorTitleBar = Act.FontColor;
        Act.GridFontNameTitleBar = "Segoe UI";
        Act.GridFontSizeTitleBar = 10;
        Act.GridLineHeightTitleBar = 2;
        Act.GridBackColorEvenRow = Color.FromArgb(245, 245, 245);
        Act.GridHorizontalLineColor = Color.FromArgb(240, 240, 240);
        Act.GridVerticalLineColor = Color.FromArgb(176, 176, 176);

        // Only the named Color.Black assigned by the bw.invert case compares equal here, which
        // gives that theme a white focus pen; every other theme gets a black one.
        if (Act.BackColor == Color.Black) Act.FocusPen = new Pen(Color.White);
        else Act.FocusPen = new Pen(Color.Black);

    }

    internal static void read_config()
    {
        // Defaults come first, so a missing file, a missing key or a rejected value leaves the
        // built-in setting in place.
        set_config_defaults();

        try
        {
            string config_file = Path.Combine(ThemePath, "dimens.json");
            if (File.Exists(config_file))
            {
                string dat = File.ReadAllText(config_file, Encoding.UTF8);
                if (!string.IsNullOrEmpty(dat))
                {
                    Dictionary<string, string> di = new Dictionary<string, string>();
                    // A minimal reader for a flat object: braces, line breaks and spaces are
                    // trimmed, entries are split on commas and each entry on colons, and quotes
                    // are stripped, so values that contain commas or colons, or nested objects,
                    // are not read correctly.
                    dat = dat.Trim("{}\r\n ".ToCharArray());
                    string[] lines = dat.Split(new char[] { ',' });
                    foreach (string line in lines)
                    {
                        string[] x = line.Trim("\r\n ".ToCharArray()).Split(new char[] { ':' });
                        // An entry without a colon, or a repeated key, throws here; the outer
                        // catch then skips every override, so the whole file has no effect. For
                        // example, {"ButtonWidth": "90"} yields the key ButtonWidth with the value
                        // 90.
                        di.Add(x[0].Trim("\" ".ToCharArray()), x[1].Trim("\r\n\" ".ToCharArray()));
                    }
                    // Each key is applied in its own try block, so one unparsable value keeps its
                    // default without stopping the others.
                    try { if (di.ContainsKey("ButtonWidth")) Themes.Act.ButtonWidth = int.Parse(di["ButtonWidth"]); } catch { }
                    try { if (di.ContainsKey("ButtonWidthText")) Themes.Act.ButtonWidthText = int.Parse(di["ButtonWidthText"]); } catch { }

                    try { if (di.ContainsKey("BorderColor")) Themes.Act.BorderColor = get_color(di["BorderColor"]); } catch { }
                    try { if (di.ContainsKey("MouseDownBackColor")) Themes.Act.MouseDownBackColor = get_color(di["MouseDownBackColor"]); } catch { }
                    try { if (di.ContainsKey("BackColor")) Themes.Act.BackColor = get_color(di["BackColor"]); } catch { }
                    // FocusPenColor sets both the focus color and a new pen built from it.
                    try { if (di.ContainsKey("FocusPenColor")) { Themes.Act.FocusColor = get_color(di["FocusPenColor"]); Themes.Act.FocusPen = new Pen(Themes.Act.FocusColor); }} catch { }
                    try { if (di.ContainsKey("ForeColor")) Themes.Act.ForeColor = get_color(di["ForeColor"]); } catch { }
                    try { if (di.ContainsKey("FontColor")) Themes.Act.FontColor = get_color(di["FontColor"]); } catch { }

                    try { if (di.ContainsKey("IconColor")) Themes.Act.IconColor = get_color(di["IconColor"]); } catch { }


                    try { if (di.ContainsKey("GridBackColorTitleBar")) Themes.Act.GridBackColorTitleBar = get_color(di["GridBackColorTitleBar"]); } catch { }
                    try { if (di.ContainsKey("GridFontColorTitleBar")) Themes.Act.GridFontColorTitleBar = get_color(di["GridFontColorTitleBar"]); } catch { }
                    try { if (di.ContainsKey("GridFontNameTitleBar")) Themes.Act.GridFontNameTitleBar = di["GridFontNameTitleBar"]; } catch { }
                    try { if (di.ContainsKey("GridFontSizeTitleBar")) Themes.Act.GridFontSizeTitleBar = int.Parse(di["GridFontSizeTitleBar"]); } catch { }
                    try { if (di.ContainsKey("GridLineHeightTitleBar")) Themes.Act.GridLineHeightTitleBar = int.Parse(di["GridLineHeightTitleBar"]); } catch { }
                    try { if (di.ContainsKey("GridBackColorEvenRow")) Themes.Act.GridBackColorEvenRow = get_color(di["GridBackColorEvenRow"]); } catch { }
                    try { if (di.ContainsKey("GridHorizontalLineColor")) Themes.Act.GridHorizontalLineColor = get_color(di["GridHorizontalLineColor"]); } catch { }
                    try { if (di.ContainsKey("GridVerticalLineColor")) Themes.Act.GridVerticalLineColor = get_color(di["GridVerticalLineColor"]); } catch { }
                }                
            }
        }
        catch { }

        // Built after all overrides, and even when reading failed, so the brush always matches the
        // final BackColor.
        Themes.Act.BackBrush = new SolidBrush(Themes.Act.BackColor);
    }

    private static Color get_color(string hex)
    {
        if (!string.IsNullOrEmpty(hex))
        {
            // Six hex digits are read as RGB with alpha forced to FF, and eight as ARGB with alpha
            // first; for example, 333333 becomes FF333333, which is opaque. Other lengths,
            // including a leading #, fall back to WhiteSmoke, and non-hex characters throw to the
            // caller's catch.
            switch (hex.Length)
            {
                case 6: return Color.FromArgb(int.Parse("FF" + hex, NumberStyles.HexNumber));
                case 8: return Color.FromArgb(int.Parse(hex, NumberStyles.HexNumber));
            }
        }
        return Color.WhiteSmoke;
    }
}
