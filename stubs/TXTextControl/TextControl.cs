// Stand-in for TX Text Control's TextControl (not served by any registry), written from its callers in 010 and 028:
// a RichTextBox that loads RTF (file, stream or string) and the text of Word 2007+ documents, and saves plain text or HTML.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;
using System.Xml.Linq;

namespace TXTextControl
{
    public enum StreamType { InternalFormat = 1, RichTextFormat = 2, HTMLFormat = 4, PlainText = 8, MSWord = 16, WordprocessingML = 32 }
    public enum StringStreamType { InternalFormat = 1, RichTextFormat = 2, HTMLFormat = 4, PlainText = 8 }
    public enum EditMode { Edit = 0, ReadAndSelect = 1, ReadOnly = 3 }
    public enum ViewMode { Normal = 0, PageView = 2, SimpleControl = 512 }

    public class TextControl : RichTextBox
    {
        /// <summary>
        /// Any mode other than Edit only sets ReadOnly, so after ReadAndSelect this getter gives
        /// ReadOnly, while TX Text Control keeps the mode that was set.
        /// </summary>
        public EditMode EditMode { get => ReadOnly ? EditMode.ReadOnly : EditMode.Edit; set => ReadOnly = value != EditMode.Edit; }
        public ViewMode ViewMode { get; set; }

        public void ResetContents() { Clear(); }

        /// <summary>Loads a file of the given format.</summary>
        public void Load(string path, StreamType type)
        {
            using (var fs = File.OpenRead(path)) Load(fs, type);
        }

        public void Load(Stream stream, StreamType type)
        {
            switch (type)
            {
                case StreamType.RichTextFormat:
                case StreamType.InternalFormat:
                    LoadFile(stream, RichTextBoxStreamType.RichText); break;
                case StreamType.PlainText:
                    LoadFile(stream, RichTextBoxStreamType.PlainText); break;
                case StreamType.WordprocessingML:
                    Text = WordText(stream); break;
                // HTMLFormat and MSWord throw in this stub, while TX Text Control loads both.
                default:
                    throw new NotSupportedException("TXTextControl stand-in: format " + type + " cannot be loaded");
            }
        }

        /// <summary>Loads the document from a string.</summary>
        public void Load(string text, StringStreamType type)
        {
            if (type == StringStreamType.RichTextFormat || type == StringStreamType.InternalFormat) Rtf = text; else Text = text;
        }

        public void Save(out string text, StringStreamType type)
        {
            switch (type)
            {
                case StringStreamType.PlainText: text = Text; break;
                case StringStreamType.HTMLFormat:
                    // Only the text lines, HTML-encoded and joined by <br>, are written here,
                    // while TX Text Control's HTML export keeps the formatting.
                    text = "<html><body>" + string.Join("<br>", Lines.Select(WebUtility.HtmlEncode)) + "</body></html>"; break;
                default: text = Rtf; break;
            }
        }

        // The paragraphs of word/document.xml of a .docx package.
        private static string WordText(Stream stream)
        {
            XNamespace w = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
            using (var zip = new ZipArchive(stream, ZipArchiveMode.Read, true))
            using (var part = zip.GetEntry("word/document.xml").Open())
            {
                var doc = XDocument.Load(part);
                var sb = new StringBuilder();
                foreach (var p in doc.Descendants(w + "p"))
                    sb.AppendLine(string.Concat(p.Descendants(w + "t").Select(t => t.Value)));
                return sb.ToString();
            }
        }
    }
}
