/*
 * Merges two RTF documents into one, and builds RTF picture groups from GDI+ drawing. MergeRTFs
 * finds the font and color tables with getRTFBlock and splits them into entries with
 * ExtractRTFFonts and ExtractRTFColors. It then renumbers the second document's \f, \cf, \cb and
 * \clcbpat codes so they point into the merged tables, and joins the first body, a caller-given
 * break and the second body under the first document's header. New font numbers come from the
 * static base_nr, which keeps its value across calls. GetImageAsRTFString records a Paint callback
 * into an enhanced metafile, converts it to WMF bytes through GDI+ and a temp file, and
 * hex-encodes them into a \pict group sized by GetWidthAndHeight.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using System.IO;

namespace galvolin.ui
{
    public class RTFUtiles
    {
        /// <summary>
        /// Callback that draws the picture content onto the metafile's Graphics; the image passed
        /// with it only supplies the reference device context and the pixel size.
        /// </summary>
        public delegate void Paint(Graphics g);

        /// <summary>
        /// Prefix for the font numbers given to second-document fonts that the first document
        /// lacks; it grows by one per such font and is never reset.
        /// </summary>
        public static int base_nr = 42;

        /// <summary>
        /// Option bits for GdipEmfToWmfBits; only Default and IncludePlaceable are passed in this
        /// class.
        /// </summary>
        [Flags]
        private enum EmfToWmfBitsFlags
        {
            EmfToWmfBitsFlagsDefault = 0x00000000,
            EmfToWmfBitsFlagsEmbedEmf = 0x00000001,
            EmfToWmfBitsFlagsIncludePlaceable = 0x00000002,
            EmfToWmfBitsFlagsNoXORClip = 0x00000004
        };
        /// <summary>
        /// GDI mapping-mode values; MM_ANISOTROPIC (8) is used for every conversion, matching the 8
        /// in the \wmetafile8 keyword written by GetImageAsRTFString.
        /// </summary>
        const int MM_ISOTROPIC = 7;
        const int MM_ANISOTROPIC = 8;

        /// <summary>
        /// Called twice: with a zero size and null buffer it returns the needed byte count, then a
        /// second call fills a buffer of that size.
        /// </summary>
        [DllImport("gdiplus.dll")]
        private static extern uint GdipEmfToWmfBits(IntPtr _hEmf,
            uint _bufferSize, byte[] _buffer, int _mappingMode,
            EmfToWmfBitsFlags _flags);
        [DllImport("gdi32.dll")]
        private static extern IntPtr SetMetaFileBitsEx
             (uint _bufferSize, byte[] _buffer);
        [DllImport("gdi32.dll")]
        private static extern IntPtr CopyMetaFile(IntPtr hWmf, string filename);
        [DllImport("gdi32.dll")]
        private static extern bool DeleteMetaFile(IntPtr hWmf);
        [DllImport("gdi32.dll")]
        static extern bool DeleteEnhMetaFile(IntPtr hEmf);
        /// <summary>
        /// Overload taking the handle and size as int, used by GetWmfByteArray.
        /// </summary>
        [DllImport("gdiplus.dll", SetLastError = true)]
        private static extern int GdipEmfToWmfBits(int hEmf, int uBufferSize,
            byte[] bBuffer, int iMappingMode, EmfToWmfBitsFlags flags);

        /// <summary>
        /// Returns the whole group starting at the first "{\" + blockName, braces included, by
        /// counting nesting depth until it returns to zero, or "" when the name is absent. For
        /// "colortbl" in "{\rtf1{\colortbl ;\red0\green0\blue0;}...}" it returns "{\colortbl
        /// ;\red0\green0\blue0;}".
        /// </summary>
        public static string getRTFBlock(string blockName, string rtf)
        {
            int startIndex = rtf.IndexOf(@"{\" + blockName);
            if (startIndex < 0)
            {
                return "";
            }
            int blockStart = startIndex;
            var stack = new Stack<char>();
            // The group's own opening brace is pushed up front, so the scan starts at the next
            // character.
            stack.Push('{');
            while (stack.Count != 0 && startIndex < rtf.Length)
            {
                startIndex++;
                if (rtf[startIndex] == '{')
                {
                    stack.Push('{');
                }
                else if (rtf[startIndex] == '}')
                {
                    stack.Pop();
                }
            }
            if (stack.Count == 0)
            {
                // startIndex rests on the brace that closed the group, hence the +1 to include it.
                var block = rtf.Substring(blockStart, startIndex - blockStart + 1);
                return block;
            }
            throw new Exception("Error in doc format");
        }

        /// <summary>
        /// Both inputs need a font table, because ExtractRTFFonts throws on the "" that getRTFBlock
        /// returns otherwise. The marker "#@#@" goes after every rewritten code so later Replace
        /// calls for other numbers cannot match a code already rewritten; all markers are removed
        /// before joining.
        /// </summary>
        public static string MergeRTFs(string rtf1, string rtf2, string mergingBreak)
        {
            var fonttbl1 = getRTFBlock("fonttbl", rtf1);
            List<string> fonts1 = ExtractRTFFonts(fonttbl1);

            var fonttbl2 = getRTFBlock("fonttbl", rtf2);
            List<string> fonts2 = ExtractRTFFonts(fonttbl2);

            for (int i = 0; i < fonts2.Count; i++)
            {
                var font = fonts2[i];
                try
                {
                    if (!fonts1.Contains(font) && font.StartsWith("{\\f"))
                    {
                        // For "{\f1\fswiss Arial;}", fontSubStr is "1\fswiss Arial;}", the number
                        // ends at the backslash giving "1", and fontName is "Arial;}", the text
                        // after the first space.
                        var fontSubStr = font.Substring(3);
                        var countIdx = fontSubStr.IndexOf("\\");
                        var spaceIdx = fontSubStr.IndexOf(" ");
                        // With no backslash after the number, the first space ends it instead.
                        if (countIdx < 0 && spaceIdx > 0) countIdx = spaceIdx;
                        var countStr = fontSubStr.Substring(0, countIdx);
                        int countInt;
                        if (int.TryParse(countStr, out countInt))
                        {
                            var fontCountStr = "\\f" + countInt.ToString();
                            var fontName = fontSubStr.Substring(spaceIdx + 1).Trim();

                            bool replacedFont = false;
                            // A font of rtf1 whose entry ends with the same name text lends its
                            // number. If rtf1 has "{\f0\fnil Arial;}", every "\f1" in rtf2 becomes
                            // "\f#@#@0". The entry then leaves fonts2, and i steps back so the
                            // next entry is not skipped.
                            for (int j = 0; j < fonts1.Count; j++)
                            {
                                var exFont = fonts1[j];
                                if (exFont.EndsWith(" " + fontName))
                                {
                                    var existingFontSubStr = exFont.Substring(3);
                                    var existingCountIdx = existingFontSubStr.IndexOf("\\");
                                    var existingSpaceIdx = existingFontSubStr.IndexOf(" ");
                                    if (existingCountIdx < 0 && existingSpaceIdx > 0) existingCountIdx = existingSpaceIdx;
                                    var existingCountStr = existingFontSubStr.Substring(0, existingCountIdx);
                                    int existingCountInt;
                                    if (int.TryParse(existingCountStr, out existingCountInt))
                                    {
                                        var existingFontCountStr = "\\f#@#@" + existingCountInt.ToString();

                                        rtf2 = rtf2.Replace(fontCountStr, existingFontCountStr);
                                        fonts2.RemoveAt(i);
                                        i--;
                                        replacedFont = true;
                                        break;
                                    }
                                }
                            }

                            // Otherwise the new number is base_nr followed by the old digits as
                            // text. With base_nr 42, \f1 becomes \f421, and the entry itself is
                            // rewritten so the merged table declares that number.
                            if (!replacedFont)
                            {
                                var newFontCountStr = "\\f#@#@" + base_nr.ToString() + countInt.ToString();
                                rtf2 = rtf2.Replace(fontCountStr, newFontCountStr);
                                fonts2[i] = fonts2[i].Replace(fontCountStr, newFontCountStr);
                                base_nr++;
                            }
                        }
                    }
                }
                catch { }
            }

            // Union keeps rtf1's entries first and in order, then adds rtf2's remaining entries,
            // dropping exact duplicate strings.
            var mergeFontTbl = fonts1.Union(fonts2);
            var fontTblList = new List<string>(mergeFontTbl);

            var newFontTbl = @"{\fonttbl";
            foreach (var fontItem in fontTblList)
                newFontTbl += fontItem.Replace("#@#@", "");
            newFontTbl += @"}";

            // A missing color table is treated as an empty one, so the null check below always
            // finds text.
            var colortbl1 = getRTFBlock("colortbl", rtf1);
            if (string.IsNullOrEmpty(colortbl1))
                colortbl1 = "{\\colortbl ;}";
            List<string> colors1;
            if (!string.IsNullOrEmpty(colortbl1))
                colors1 = ExtractRTFColors(colortbl1.Replace("\r", "").Replace("\n", ""));
            else
                colors1 = new List<string>();

            var colortbl2 = getRTFBlock("colortbl", rtf2);
            if (string.IsNullOrEmpty(colortbl2))
                colortbl2 = "{\\colortbl ;}";
            List<string> colors2 = ExtractRTFColors(colortbl2.Replace("\r", "").Replace("\n", ""));

            List<string> mergeColorTbl = colors1.Union(colors2).ToList();
            List<string> colorTblList = new List<string>(mergeColorTbl);

            // The leading ";" restores the auto color at index 0, so listed colors are numbered
            // from 1 as RTF color references expect.
            var newColorTbl = @"{\colortbl ;";
            foreach (var colorItem in colorTblList)
                newColorTbl += colorItem + ";";
            newColorTbl += @"}";


            // If colors1 is [red, green] and colors2 is [green, blue], the merge is [red, green,
            // blue]. rtf2's \cf1 (green) becomes \cf2 and \cf2 (blue) becomes \cf3, and the marker
            // keeps the second Replace from catching the first one's result.
            for (int i = 1; i <= colors2.Count; i++)
            {
                int searchIdx = mergeColorTbl.IndexOf(colors2[i - 1]) + 1;
                if (searchIdx > 0)
                {
                    try
                    {
                        var existingCf = @"\cf" + i.ToString();
                        var newCf = @"\cf#@#@" + searchIdx.ToString();
                        rtf2 = rtf2.Replace(existingCf, newCf);

                        existingCf = @"\cb" + i.ToString();
                        newCf = @"\cb#@#@" + searchIdx.ToString();
                        rtf2 = rtf2.Replace(existingCf, newCf);

                        existingCf = @"\clcbpat" + i.ToString();
                        newCf = @"\clcbpat#@#@" + searchIdx.ToString();
                        rtf2 = rtf2.Replace(existingCf, newCf);
                    }
                    catch { }
                }
            }

            rtf2 = rtf2.Replace("#@#@", "");

            // Read again because renumbering changed the length of rtf2's font table.
            fonttbl2 = getRTFBlock("fonttbl", rtf2);
            var startFontTable = rtf1.IndexOf(@"{\fonttbl");
            var startFontTable2 = rtf2.IndexOf(@"{\fonttbl");

            var strHeader = rtf1.Substring(0, startFontTable);
            var endFontTable = startFontTable + (fonttbl1.Length - 1);
            // strRest runs from just after rtf1's font table through rtf1's last closing brace.
            // When a color table follows, everything up to its end is then dropped.
            var strRest = rtf1.Substring(endFontTable + 1, rtf1.LastIndexOf('}') - endFontTable);
            var startColorTable = strRest.IndexOf(@"{\colortbl");
            if (startColorTable >= 0)
                strRest = strRest.Substring(startColorTable + colortbl1.Length);
            // Drops rtf1's final closing brace so rtf2's body stays inside the same document
            // group; rtf2 keeps its own last brace, which ends the result.
            var lastcurly1 = strRest.LastIndexOf('}');
            if (lastcurly1 >= 0)
                strRest = strRest.Substring(0, lastcurly1);


            // Takes rtf2 after its font table and, when present, after its color table, so only
            // its body follows mergingBreak.
            var strRest2 = rtf2.Substring(startFontTable2 + fonttbl2.Length);
            var startColorTable2 = strRest2.IndexOf(@"{\colortbl");
            if (startColorTable2 >= 0)
                strRest2 = strRest2.Substring(startColorTable2 + colortbl2.Length);

            var mergeRtf = strHeader + newFontTbl + newColorTbl + strRest + mergingBreak + strRest2;

            return mergeRtf;
        }

        /// <summary>
        /// Splits a font table into entries. Depth 1 is the table's own group, and each group
        /// opened at depth 2 is one entry, cut out with any nested groups when depth falls back to
        /// 1. Throws if the braces never close, including for an empty string.
        /// </summary>
        private static List<string> ExtractRTFFonts(string fontTableBlock)
        {
            var stack = new Stack<char>();
            var resultList = new List<string>();
            int subStringStart = 0;
            stack.Push('{');
            int subStringLength;
            int i = 0;

            while (stack.Count > 0 && i < fontTableBlock.Length)
            {
                i++;
                if (fontTableBlock[i] == '{')
                {
                    stack.Push('{');
                    if (stack.Count == 2)
                        subStringStart = i;
                }
                else if (fontTableBlock[i] == '}')
                {
                    stack.Pop();
                    if (stack.Count == 1)
                    {
                        subStringLength = i - subStringStart + 1;
                        resultList.Add(fontTableBlock.Substring(subStringStart, subStringLength));
                    }
                }
            }
            if (stack.Count == 0)
            {
                return resultList;
            }
            throw new Exception("Malformed font table passed");
        }

        private static List<string> ExtractRTFColors(string colorTableBlock)
        {
            // Cuts the 11 characters of "{\colortbl " and the final ";}", then splits on ';'
            // without empty parts. "{\colortbl ;\red0\green0\blue0;}" gives
            // ["\red0\green0\blue0"], while "{\colortbl ;}" (length 13) gives an empty list; line
            // breaks must be stripped first, as MergeRTFs does.
            if (colorTableBlock.Length > 13)
                return colorTableBlock.Substring(11, colorTableBlock.Length - 13).Trim().Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries).ToList();

            return new List<string>();
        }

        private static string GetWidthAndHeight(Image image, float dpiX, float dpiY)
        {
            // \picw and \pich are in hundredths of a millimetre (2540 per inch), the goal sizes in
            // twips (1440 per inch), and the height gets 8 extra pixels. At 96 dpi a width of 96
            // pixels gives 2540 and 1440.
            int wmm = (int)(image.Width * 2540f / dpiX);
            int hmm = (int)((image.Height + 8) * 2540f / dpiY);
            int wtw = (int)(image.Width * 1440f / dpiX);
            int htw = (int)((image.Height + 8) * 1440f / dpiY);
            return string.Format("\\picw{0}\\pich{1}\\picwgoal{2}\\pichgoal{3}", wmm, hmm, wtw, htw);
        }

        public static string GetImageAsRTFString(Image image, Paint p = null)
        {
            Metafile mf = null;
            float dpiX, dpiY;
            using (Graphics g = Graphics.FromImage(image))
            {
                // The image's device context is only the metafile's reference and is released
                // straight after the metafile is created.
                IntPtr hdc = g.GetHdc();
                mf = new Metafile(hdc, EmfType.EmfOnly);
                g.ReleaseHdc(hdc);
            }
            using (Graphics g = Graphics.FromImage(mf))
            {
                if (p != null)
                {
                    p(g);
                }
                // Resolution is read from the metafile's Graphics after p has drawn, and later
                // sizes the picture.
                dpiX = g.DpiX;
                dpiY = g.DpiY;
            }

            IntPtr hEmf = mf.GetHenhmetafile();
            // The first call gets the WMF size and the second fills the buffer; SetMetaFileBitsEx
            // then turns those bytes into a WMF handle.
            uint bufferSize = GdipEmfToWmfBits(hEmf, 0u, null, MM_ANISOTROPIC, EmfToWmfBitsFlags.EmfToWmfBitsFlagsDefault);
            byte[] buffer = new byte[bufferSize];
            GdipEmfToWmfBits(hEmf, bufferSize, buffer, MM_ANISOTROPIC, EmfToWmfBitsFlags.EmfToWmfBitsFlagsDefault);
            IntPtr hWmf = SetMetaFileBitsEx(bufferSize, buffer);
            string tempFile = Path.GetTempFileName();
            // The WMF is written to a temp file whose bytes are read back; both GDI handles are
            // freed first, and a failed delete of the file is ignored.
            CopyMetaFile(hWmf, tempFile);
            DeleteMetaFile(hWmf);
            DeleteEnhMetaFile(hEmf);

            var stream = new MemoryStream();
            byte[] wmfBytes = File.ReadAllBytes(tempFile);
            int wmfLength = wmfBytes.Length;
            stream.Write(wmfBytes, 0, wmfLength);
            try
            {
                File.Delete(tempFile);
            }
            catch { }

            // Each byte becomes two hex digits once BitConverter's dashes are removed.
            return "{\\pict\\wmetafile8" + GetWidthAndHeight(image, dpiX, dpiY) + " " + BitConverter.ToString(stream.ToArray()).Replace("-", "") + "}";
        }

        private static byte[] GetWmfByteArray(Metafile mf)
        {
            // Returns WMF bytes with the placeable header, using the same size-then-fill pair of
            // calls on the int-handle overload.
            int hEmf = mf.GetHenhmetafile().ToInt32();
            int iBits = GdipEmfToWmfBits(hEmf, 0, null, MM_ANISOTROPIC, RTFUtiles.EmfToWmfBitsFlags.EmfToWmfBitsFlagsIncludePlaceable);
            byte[] bBits = new byte[iBits];
            GdipEmfToWmfBits(hEmf, iBits, bBits, MM_ANISOTROPIC, RTFUtiles.EmfToWmfBitsFlags.EmfToWmfBitsFlagsIncludePlaceable);
            return bBits;
        }
    }
}
