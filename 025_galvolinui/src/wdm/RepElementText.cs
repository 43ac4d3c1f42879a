/*
 * Paints a text element in one of four ways. Rotated plain text is used when Angle is non-zero,
 * and HtmlRenderer lays out justified text when UIGlobalVars.UseHTMLRenderer is set. A manual
 * segment-by-segment layout handles rich or spaced text, and a single DrawString covers the rest.
 * The rich paths rely on GetList, which splits Text at control character 5 into RichText segments
 * carrying font changes and line breaks, and on measure_line_width to centre each line.
 */
namespace galvolin.ui.wdm
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Text;
    using talrevik.central.global.definitions;
    using System.Windows.Forms;
    using TheArtOfDev.HtmlRenderer.WinForms;

    internal class RepElementText : RepElemenetBaseClass
    {
        #region internal classes
        /// <summary>
        /// One run of text in a single font. A null Font means the element's own font, and
        /// starts_with_new_line makes the painter move to the next line before drawing the run.
        /// </summary>
        public class RichText
        {
            public Font Font { get; set; }
            public string Text { get; set; }
            public bool starts_with_new_line { get; set; }
            
            public RichText()
            {
            }

            public RichText(string text, bool new_line)
            {
                Text = text;
                starts_with_new_line = new_line;
            }
            public RichText(string text, Font font, bool new_line) : this(text, new_line)
            {
                Font = font;
            }
        }
        #endregion

        public RepElementText(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }

        public override void PaintOn(Graphics g, bool screen)
        {
            bool inline = false;
            // The brush uses the foreground colour returned by draw_background, which has already
            // filled the background before any text is drawn.
            Brush brush = new SolidBrush(draw_background(g));

            // x is the horizontal anchor: the right edge minus 4 for Right, the middle minus 2 for
            // Center, and Left + 2 otherwise. Example: Left 10 and Width 100 give 106, 58 and 12.
            float x;
            StringFormat StringFormat = new StringFormat()
            {
                Trimming = StringTrimming.Word
            };
            string alignment_str;
            if (Alignment == (int)alignment.Right)
            {
                x = Left + Width - 4;
                StringFormat.Alignment = StringAlignment.Far;
                alignment_str = "right";
            }
            else if (Alignment == (int)alignment.Center)
            {
                x = Left + Width / 2 - 2;
                StringFormat.Alignment = StringAlignment.Center;
                alignment_str = "center";
            }
            else if (Alignment == (int)alignment.Justify)
            {
                x = Left + 2;
                alignment_str = "justify";
            }
            else
            {
                x = Left + 2;
                alignment_str = "left";
            }
            // Rotation turns by -Angle around the anchor (x, Top) and restores the saved transform
            // afterwards, so later drawing on g is not rotated. This branch draws Text as it is,
            // without the StringFormat.
            if (Angle != 0)
            {
                Matrix OrgTransform = g.Transform.Clone();
                Matrix TranslateMatrix = g.Transform.Clone();
                TranslateMatrix.RotateAt(-Angle, new PointF(Convert.ToSingle(x), Convert.ToSingle(this.Top)));
                g.Transform = TranslateMatrix;
                g.DrawString(Text, Font, brush, Convert.ToSingle(x), Convert.ToSingle(this.Top));
                g.Transform = OrgTransform;
            }
            else
            {
                // StringAlignment has no justify option, so segments become spans with their own
                // font rules and line breaks become <br>. The block is then laid out by
                // HtmlRenderer at Left + 2, with width Width + 2 and ZLNA as the pixel line
                // height.
                if (UIGlobalVars.UseHTMLRenderer && Alignment== (int)alignment.Justify)
                {
                    List<RichText> list2 = GetList(Font, Text, g.PageScale);
                    StringBuilder sb2 = new StringBuilder();
                    foreach (var item in list2)
                    {
                        if (item.starts_with_new_line)
                        {
                            sb2.Append("<br>");
                        }
                        if (!string.IsNullOrEmpty(item.Text))
                        {
                            sb2.Append("<span style='" + GetHtmlStylePartFont(item.Font) + "'>");
                            sb2.Append(item.Text);
                            sb2.Append("</span>");
                        }
                    }
                    // Clears any clip region on g so the HTML output is not cut off by it.
                    g.ResetClip();
                    HtmlRender.RenderGdiPlus(g, "<div style='" + GetHtmlStylePartFont(Font) +
                        "text-align:" + alignment_str + ";" +
                        "line-height:" + ZLNA.ToString() + "px;" +
                        "'>" + sb2+ "</div>", Left + 2, Top,
                        this.Width + 2);
                    return;
                }
                else if (Alignment != (int)alignment.Right && (LineH > 10 || LwCh != 0 || Text.IndexOf((char)5) >= 0 || Text.IndexOf((char)13) >= 0 || Caps == true))
                {
                    StringFormat.LineAlignment = StringAlignment.Near;

                    List<RichText> list = GetList(Font, Text, g.PageScale);
                    PointF pos = new PointF(x, this.Top);
                    // yOffset is the ascent's share of the line spacing, so a font's height times
                    // yOffset approximates the distance from a line's top to its baseline.
                    float yOffset = ((Font.FontFamily.GetCellAscent(Font.Style) + 0.5f) / (Font.FontFamily.GetLineSpacing(Font.Style) + 0.5f));
                    float top = Font.GetHeight(g) * yOffset;
                    // Together with the extra 1 added at each break, a new line moves down LineH +
                    // ZLNA + 2; for example LineH 12 and ZLNA 3 move 17 units.
                    float dy = LineH + ZLNA+1.0f;
                    // pos carries the drawing position across segments, so each segment continues
                    // where the previous one ended unless it starts a new line.
                    for (int i = 0; i < list.Count; i++)
                    {
                        RichText richText = list[i];
                        string text = richText.Text;
                        Font font = richText.Font ?? this.Font;
                        SizeF sizeSpace = g.MeasureString("W\r\n", font);
                        // Small capitals use five sixths of the segment size, so 12 becomes 10.
                        Font smallFont = font.SetSize(font.Size - font.Size / 6);
                        // These y values shift each font down so that its baseline lands on the
                        // element font's baseline, letting different sizes share one line.
                        float yGrowing = (Top + top - font.GetHeight(g) * yOffset);
                        float yGrowingCapital = (Top + top - smallFont.GetHeight(g) * yOffset);
                        if (richText.starts_with_new_line)
                        {
                            pos.X = x;
                            pos.Y = pos.Y + dy+1;
                            inline = false;
                        }
                        // For centring, the whole line is measured once at its first segment;
                        // later segments on the same line continue from pos.X until a break resets
                        // inline.
                        if (Alignment == (int)alignment.Center)
                        {
                            if (!inline)
                            {
                                float sumWidth = this.measure_line_width(g, font, StringFormat, list, i);
                                // Starting half the line width left of the anchor, plus 4, centres
                                // the line on x.
                                pos.X = x - sumWidth / 2 + 4;
                            }
                            inline = true;
                        }
                        // Drawing goes character by character so that letter spacing (LwCh / 2 per
                        // character) and small capitals can be applied.
                        if (Caps || LwCh != 0)
                        {
                            float tebX = pos.X;
                            bool one_char_only = true;
                            for(int i_char=0;i_char< text.Length;i_char++)
                            {
                                char @char = text[i_char];
                                if (Caps)
                                {
                                    string sym = @char.ToString().ToUpper();
                                    // The first letter and each letter after a space are drawn
                                    // full size and the rest in smallFont, because one_char_only
                                    // becomes true only after a space.
                                    if (one_char_only)
                                    {
                                        g.DrawString(sym, font, brush, tebX, yGrowing, StringFormat);
                                        tebX += staticFuncs.MeasureDisplayStringWidth(g,sym, font) / 1.2f;
                                    }
                                    else
                                    {
                                        g.DrawString(sym, smallFont, brush, tebX, yGrowingCapital, StringFormat);
                                        tebX += staticFuncs.MeasureDisplayStringWidth(g, sym, smallFont) / 1.2f;
                                    }
                                    one_char_only = @char == ' ';
                                }
                                else
                                {
                                    // Letter spacing without Caps draws at pos.Y and advances by
                                    // the measured width / 1.44 - 5; a space is measured as "."
                                    // instead.
                                    string sym = @char.ToString();
                                    g.DrawString(sym , font, brush, tebX, pos.Y, StringFormat);
                                    if (@char == ' ')
                                        tebX += g.MeasureString(".", font, (int)Width, StringFormat).Width/1.44f - 5;
                                    else
                                        tebX += staticFuncs.MeasureDisplayStringWidth(g,  sym, font) / 1.44f - 5;
                                }
                                tebX += LwCh / 2f;
                            }
                            pos.X = tebX;
                        }
                        else
                        {
                            // A plain segment is drawn at pos, then pos advances by its measured
                            // width / 1.03 so the next segment follows on the same line; empty
                            // blank-line segments do not move pos.
                            g.DrawString(text, font, brush, pos);
                            if (text.Length > 0)
                                pos.X = pos.X + g.MeasureString(text, font, (int)Width, StringFormat).Width/1.03f;
                        }
                    }
                }
                else
                {
                    // Single-call fallback, where the StringFormat alignment relative to anchor x
                    // handles Right and Center.
                    g.DrawString(Text, Font, brush, x, this.Top, StringFormat);
                }
            }
        }

        /// <summary>
        /// Builds CSS font rules for HtmlRenderer, with decimal commas turned into dots.
        /// Pixel-sized fonts are scaled by 1.6 / 3.55, so 20 px becomes about 9.01px; all other
        /// units are written in points.
        /// </summary>
        public static string GetHtmlStylePartFont(Font font)
        {
            StringBuilder ret = new StringBuilder("font-family:");
            ret.Append(font.Name);
            ret.Append(";font-size:");
            if (font.Unit == GraphicsUnit.Pixel)
            {
                ret.Append((font.Size / 3.55 * 1.6).ToString().Replace(",", ".") + "px;");
            }
            else
            {
                ret.Append(font.SizeInPoints.ToString().Replace(",", ".") + "pt;");
            }
            if (font.Bold)
            {
                ret.Append(@"font-weight:bold;");
            }
            if (font.Italic)
            {
                ret.Append(@"font-style:italic;"); 
            }
            if (font.Underline)
            {
                ret.Append(@"text-decoration:underline;");
            }
            return ret.ToString();
        }

        /// <summary>
        /// Sums segment widths from index i up to the next segment that starts a new line. It
        /// follows PaintOn's per-character split for Caps and LwCh but with its own factors: width
        /// / 1.6 - 2 per character and LwCh / 2.56 spacing. Its small font is sized from the font
        /// argument, not from the segment's font.
        /// </summary>
        private float measure_line_width(Graphics gr, Font font, StringFormat stringFormat, List<RichText> richTexts,int i)
        {
            float ret = 0;
            for (int j = i; j < richTexts.Count; j++)
            {
                var item = richTexts[j];
                if (j > i && item.starts_with_new_line)
                {
                    break;
                }
                string text = item.Text;
                Font item_font = item.Font ?? font;
                Font smallFont = item_font.SetSize(font.Size - font.Size / 6);
                if (Caps || LwCh != 0)
                {
                    bool one_char_only = true;
                    for(int i_char =0;i_char< text.Length;i_char++)
                    {
                        var @char = text[i_char];
                        if (Caps)
                        {
                            var str = @char.ToString().ToUpper();
                            if (one_char_only)
                            {
                                ret += staticFuncs.MeasureDisplayStringWidth(gr,str, item_font) / 1.2f;
                            }
                            else
                            {
                                ret += staticFuncs.MeasureDisplayStringWidth(gr,str, smallFont) / 1.2f;
                            }
                            one_char_only = @char == ' ';
                        }
                        else
                        {
                            if (@char == ' ')
                                ret += gr.MeasureString(".", item_font).Width / 1.6f - 2;
                            else
                                ret += gr.MeasureString(@char.ToString(), item_font).Width / 1.6f - 2;
                        }
                        ret += LwCh / 2.56f;
                    }
                }
                else
                {
                    if (text.Length > 0)
                        ret += gr.MeasureString(text, item_font).Width;
                }

            }
            return ret;
        }

        /// <summary>
        /// Parses inline formatting into segments. A tag is char 5, a code character, a payload and
        /// a closing char 5. Font state (family, size, bold, underline) persists from tag to tag,
        /// while italic always comes from the input font. Example: "A\nB" yields "A", then "B"
        /// flagged as starting a new line.
        /// </summary>
        private List<RichText> GetList(Font font, string text, float page_scale)
        {
            List<RichText> list = new List<RichText>();
            var str_font_family = font.Name;
            var font_size = font.Size;
            var font_bold = font.Bold;
            var font_italic = font.Italic;
            var font_underline = font.Underline;
            bool new_line = false;
            // Each line break becomes the tag 5,13,10,5, so breaks are handled like any other tag
            // with code 13.
            var text_newl = text.Replace("\r", "").Replace("\n", new string(new char[] { Convert.ToChar(5), Convert.ToChar(13), Convert.ToChar(10), Convert.ToChar(5) }));
            // Without any marker the whole text is one segment in the element font.
            if (text_newl.IndexOf(Convert.ToChar(5)) < 0)
            { 
                list.Add(new RichText(text_newl, font, false));
            }
            else
            {
                while (true)
                {
                    var i = text_newl.IndexOf(Convert.ToChar(5));
                    if (i >= 0 && i < text_newl.Length)
                    {
                        // The character after the marker is the tag code; the closing marker is
                        // searched for after the code.
                        int code = text_newl[i + 1];
                        var i_es = text_newl.IndexOf(Convert.ToChar(5), i + 2);
                        // A tag is processed only when it starts the remaining text. Text before
                        // it is emitted and cut off by the branch below, so the next pass finds
                        // the tag at index 0.
                        if (i == 0)
                        {
                            if (i_es > 1)
                            {
                                switch (code)
                                {
                                    // The size payload is three digits in tenths, stored
                                    // pre-scaled: "120" at page scale 1 becomes 17.28, and the *
                                    // page_scale / 1.44 applied when fonts are built turns it back
                                    // into 12.
                                    case 4:
                                        var size = text_newl.Substring(i + 2, 3);
                                        if (float.TryParse(size, out font_size))
                                        {
                                            font_size = font_size / 10f * 1.44f / page_scale;
                                        }
                                        break;
                                    case 1:
                                        // A payload character with value 2 switches bold on; any
                                        // other value switches it off. Underline below follows the
                                        // same rule.
                                        var bold = (int)text_newl.Substring(i + 2, 1)[0];
                                        font_bold = bold == 2;
                                        break;
                                    case 2:
                                        var undl = (int)text_newl.Substring(i + 2, 1)[0];
                                        font_underline = undl == 2;
                                        break;
                                    case 5:
                                    case 25:
                                        string str_font_family2 = text_newl.Substring(i + 3, i_es - i - 3);
                                        str_font_family = str_font_family2;
                                        break;
                                    // Two breaks in a row emit an empty segment, so the blank line
                                    // still advances the position in PaintOn.
                                    case 13:
                                        if (new_line)
                                        {
                                            list.Add(new RichText("", staticFuncs.NewFont(str_font_family, font_size * page_scale / 1.44f).SetBold(font_bold).SetItalic(font_italic), new_line));
                                        }
                                        new_line = true;
                                        break;
                                    default:
                                        Logger.Append("RTGL unknown TAG: " + code.ToString());
                                        break;
                                }
                                // Removes the whole tag, including both markers.
                                text_newl = text_newl.Remove(i, i_es - i + 1);
                            }
                        }
                        // Text up to the next marker becomes a segment in the current font state,
                        // and the pending new_line flag is consumed by it.
                        if (text_newl.IndexOf(Convert.ToChar(5)) > 0)
                        {
                            list.Add(new RichText(text_newl.Substring(0, text_newl.IndexOf(Convert.ToChar(5))), staticFuncs.NewFont(str_font_family, font_size * page_scale / 1.44f).SetBold(font_bold).SetItalic(font_italic).SetUnderline(font_underline), new_line));
                            try
                            {
                                text_newl = text_newl.Substring(text_newl.IndexOf(Convert.ToChar(5))); //cut part of string already read out to return to for 
                            }
                            catch
                            {
                                text_newl = "";
                            }
                            new_line = false;
                        }
                        else if (text_newl.IndexOf(Convert.ToChar(5)) < 0)
                        {
                            list.Add(new RichText(text_newl, staticFuncs.NewFont(str_font_family, font_size * page_scale / 1.44f).SetBold(font_bold).SetItalic(font_italic).SetUnderline(font_underline), new_line));
                            new_line = false;
                        }
                    }
                    // Stops once the text is used up or no marker remains.
                    if (string.IsNullOrEmpty(text_newl) || text_newl.IndexOf(Convert.ToChar(5)) < 0)
                        break;
                }
            }
            return list;
        }
    }
}
