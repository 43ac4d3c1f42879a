/*
 * Holds one text block read from a plain text, RTF or HTML file and converts it between those
 * formats. Load derives the format from the file extension and reads the content into Text. ToText
 * and ToHtml then choose a converter by that format, and Save writes Text back to Path plus
 * FileName. The two are joined by plain concatenation, so Path must end with a directory
 * separator. Most converters return their input unchanged when conversion fails, while HtmlToText
 * returns an empty string. The static GetPhraseHtml and GetPhraseText load a file and convert it
 * in one call.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using SELVOLIO.SA.Core;
using galvolin.ui;

namespace SELVOLIO.Central
{
    public class RMPhrase
    {
        #region private
        const string CONTENTSEPARATOR_1 = "|";

        #endregion

        #region public
        /// <summary>
        /// Prefix given to names built by CreateFileName. RMPhraseInfo also searches folders for
        /// "textEBrief_*.*" with it.
        /// </summary>
        public const string FILENAMEPREFIX_EBRIEF = "textEBrief_";
        public const string EXTENSION_RTF = ".rtf";
        public const string EXTENSION_TXT = ".txt";
        public const string EXTENSION_HTM = ".htm";
        public const string EXTENSION_HTML = ".html";

        private string _path = "";
        private string _fileName = "";
        private string _description = "";
        private string _text = "";
        /// <summary>
        /// RtfText is the format until Load sets one from the file extension.
        /// </summary>
        private RMPhraseType _type = RMPhraseType.RtfText;
        /// <summary>
        /// Set by the Description and Text setters on every assignment, so it reflects only the
        /// latest one. Setting Text from "" to "a" makes it true, and setting "a" again makes it
        /// false. Load and Save do not reset it.
        /// </summary>
        private bool _changed = false;
        private string[] _contentSeparators = new string[1] { CONTENTSEPARATOR_1 };

        #endregion

        #region Constructors
        public RMPhrase()
        { }

        /// <summary>
        /// Loads at once, so the constructor throws whatever Load throws for a missing folder or
        /// file.
        /// </summary>
        public RMPhrase(string file)
        {
            Load(file);
        }

        #endregion

        #region Properties
        public string Path
        {
            get { return _path; }
            set { _path = value; }
        }

        public string FileName
        {
            get { return _fileName; }
            set { _fileName = value; }
        }

        public string Description
        {
            get { return _description; }
            set { _changed = (_description != value); _description = value; }
        }

        public string Text
        {
            get { return _text; }
            set { _changed = (_text != value); _text = value; }
        }

        internal RMPhraseType Type
        {
            get { return _type; }
            set { _type = value; }
        }

        public bool Changed
        {
            get
            {
                return _changed;
            }
        }

        #endregion

        #region Load
        /// <summary>
        /// Splits a full path into folder and file name with the Util helpers, then loads from
        /// those fields.
        /// </summary>
        public bool Load(string file)
        {
            _path = Util.ExtractPath(file);
            _fileName = Util.ExtractFileName(file, true);

            return Load();
        }

        public bool Load(string path, string fileName)
        {
            _path = path;
            _fileName = fileName;

            return Load();
        }

        /// <summary>
        /// Throws if the path or name is empty, the folder does not exist or the file is missing;
        /// otherwise it returns true and never false. On success it resets format, description and
        /// text from the file. The description is the file name without extension, passed through
        /// ConvertToInvalidPathChars.
        /// </summary>
        public bool Load()
        {
            Encoding encoding = Encoding.Default;

            if (string.IsNullOrEmpty(_path)) throw new DirectoryNotFoundException("Path missing (Phrase)");
            if (string.IsNullOrEmpty(_fileName)) throw new ArgumentNullException("FileName (Phrase)");

            if (!Directory.Exists(_path)) throw new DirectoryNotFoundException(_path);
            // Folder and name are concatenated with no separator in between, so _path must already
            // end with one.
            if (!File.Exists(_path + _fileName)) throw new FileNotFoundException(_path + _fileName);

            _type = GetPhraseType(_fileName);
            _description = InvalidPathChars.ConvertToInvalidPathChars(Util.ExtractFileName(_fileName, false));

            // For HTML the code page comes from RMEncodingDetector. If the detector returns
            // nothing, Windows-1252 is used.
            if (_type == RMPhraseType.Html)
            {
                // Get text encoding to load text into .Net-String
                string htmlEncoding = RMEncodingDetector.FromFile(_path + _fileName, RMEncodingDetectorFileType.FromFolder_STANDARD);
                if (!string.IsNullOrEmpty(htmlEncoding))
                {
                    _text = File.ReadAllText(_path + _fileName, Encoding.GetEncoding(htmlEncoding));
                }
                else
                {
                    _text = File.ReadAllText(_path + _fileName, Encoding.GetEncoding(1252));
                }
            }
            // we do not care the encoding for all other files
            else
            {
                // Text, RTF and unknown-extension files are read as code page 850, the same code
                // page Save writes with.
                _text = File.ReadAllText(_path + _fileName, Encoding.GetEncoding(850));
            }
            return true;
        }
        #endregion

        #region Converter
        /// <summary>
        /// An Unknown format returns the stored text unchanged.
        /// </summary>
        public string ToText()
        {
            switch (_type)
            {
                case RMPhraseType.Text:
                    return _text;

                case RMPhraseType.RtfText:
                    return RtfToText(_text);

                case RMPhraseType.Html:
                    return HtmlToText(_text);
            }
            return _text;
        }

        public string ToHtml()
        {
            switch (_type)
            {
                case RMPhraseType.Text:
                    return TextToHtml(_text);

                case RMPhraseType.RtfText:
                    return RtfToHtml(_text);

                case RMPhraseType.Html:
                    return _text;
            }
            return _text;
        }


        /// <summary>
        /// Lets a RichTextBox parse the RTF and reads back its plain text. If the setter rejects
        /// the input as invalid RTF, the input string is returned as it is.
        /// </summary>
        public string RtfToText(string rtfText)
        {
            try
            {
                RichTextBox richTextBox = new RichTextBox();
                richTextBox.Rtf = rtfText;
                return richTextBox.Text;
            }
            catch
            {
            }
            return rtfText;
        }

        /// <summary>
        /// The RTF is assigned to an XPRtf control through its RichTextBox base. ToHTML then works
        /// in a new temp folder whose name includes the current tick count, so concurrent calls get
        /// separate folders. The finally block deletes that folder on success and failure alike. On
        /// error the exception is logged and the RTF is returned.
        /// </summary>
        public string RtfToHtml(string rtfText)
        {
            string directory = "";
            string html = "";

            try
            {
                XPRtf rtf = new XPRtf();
                byte[] bytes = Encoding.UTF8.GetBytes(rtfText);
                MemoryStream stream = new MemoryStream(bytes);
                RichTextBox richTextBox = new RichTextBox();
                richTextBox.LoadFile(stream, RichTextBoxStreamType.RichText);
                ((RichTextBox)rtf).Rtf = rtfText;

                directory = Util.GetTempDirectory("RtfToHtml_" + DateTime.Now.Ticks, true);
                html = rtf.ToHTML(false, directory);
                return html;
            }
            catch (Exception ex)
            {
                Util.WriteLog("ERROR (Phrase.RtfToHtml()): " + ex.ToString());
            }
            finally
            {
                Util.DeleteDirectory(directory);
            }

            return rtfText;
        }

        /// <summary>
        /// Writes the HTML into a hidden WebBrowser and reads the body's InnerText. Empty input and
        /// any failure both give "", unlike the other converters, which return their input.
        /// </summary>
        public string HtmlToText(string htmlText)
        {
            string text = "";

            try
            {
                if (string.IsNullOrEmpty(htmlText)) return "";
                using (WebBrowser browser = new WebBrowser())
                {
                    browser.ScriptErrorsSuppressed = true;
                    browser.Navigate("about:blank");

                    // Navigation finishes asynchronously. The loop polls every 10 ms and pumps
                    // messages with Application.DoEvents so the browser can reach Complete, since
                    // Document is only usable after that. WebBrowser needs an STA thread, so this
                    // must run on one.
                    while (!(browser.ReadyState == WebBrowserReadyState.Complete))
                    {
                        System.Threading.Thread.Sleep(10);
                        Application.DoEvents();
                    }

                    browser.Document.Write(htmlText);
                    text = browser.Document.Body.InnerText;
                }
            }
            catch
            {
            }

            return text;
        }

        /// <summary>
        /// Parses the HTML into an XPRtf control and exports RTF, returning the HTML unchanged if
        /// either step throws.
        /// </summary>
        public string HtmlToRtf(string htmlText)
        {
            try
            {
                XPRtf rtf = new XPRtf();
                rtf.AddHTML(htmlText);
                return rtf.ToRtf();
            }
            catch
            {
            }

            return htmlText;
        }

        /// <summary>
        /// Setting Text through the Control base loads the string as plain text before XPRtf
        /// renders it as HTML. The same approach produces RTF in TextToRtf.
        /// </summary>
        public string TextToHtml(string text)
        {
            try
            {
                XPRtf rtf = new XPRtf();
                ((Control)rtf).Text = text;
                return rtf.ToHTML();
            }
            catch
            {
            }

            return text;
        }

        public string TextToRtf(string text)
        {
            try
            {
                XPRtf rtf = new XPRtf();
                ((Control)rtf).Text = text;
                return rtf.ToRtf();
            }
            catch
            {
            }

            return text;
        }

        #endregion

        #region Save
        /// <summary>
        /// Splits the full path into folder and name, stores both, then saves through the overload
        /// that uses the fields.
        /// </summary>
        public bool Save(string file, bool overwrite, bool createPath)
        {
            _path = Util.ExtractPath(file);
            _fileName = Util.ExtractFileName(file, true);

            return Save(overwrite, createPath);
        }

        public bool Save(string path, string fileName, bool overwrite, bool createPath)
        {
            _path = path;
            _fileName = fileName;
            return Save(overwrite, createPath);
        }

        /// <summary>
        /// Creates a missing folder only when createPath is true, and throws
        /// DirectoryNotFoundException if the folder still does not exist. An existing file with
        /// overwrite false also throws DirectoryNotFoundException, with the folder as its message.
        /// The result is whether the file exists after writing.
        /// </summary>
        public bool Save(bool overwrite, bool createPath)
        {
            if (string.IsNullOrEmpty(_path)) throw new DirectoryNotFoundException("Path missing (Phrase.Save)");
            if (string.IsNullOrEmpty(_fileName)) throw new ArgumentNullException("FileName missing (Phrase.Save)");

            if (!Directory.Exists(_path))
                if (!createPath || (createPath && !Util.CreateDirectory(_path)))
                    throw new DirectoryNotFoundException(_path);

            if (!overwrite && File.Exists(_path + _fileName))
                throw new DirectoryNotFoundException(_path);

            // Always writes code page 850, whatever the format, including HTML that Load read with
            // a detected encoding.
            File.WriteAllText(_path + _fileName, _text, Encoding.GetEncoding(850));

            return File.Exists(_path + _fileName);
        }

        #endregion

        #region private
        /// <summary>
        /// Compares the lower-cased extension with the constants. ".htm" and ".html" both mean
        /// HTML; anything else, including no extension, is Unknown.
        /// </summary>
        private RMPhraseType GetPhraseType(string file)
        {
            if (string.IsNullOrEmpty(file)) return RMPhraseType.Unknown;

            RMPhraseType type = RMPhraseType.Unknown;
            switch (System.IO.Path.GetExtension(file).ToLower())
            {
                case EXTENSION_TXT:
                    type = RMPhraseType.Text;
                    break;

                case EXTENSION_RTF:
                    type = RMPhraseType.RtfText;
                    break;

                case EXTENSION_HTM:
                    type = RMPhraseType.Html;
                    break;

                case EXTENSION_HTML:
                    type = RMPhraseType.Html;
                    break;
            }
            return type;
        }

        /// <summary>
        /// Keeps the extension of the current file name if one is set. Otherwise it picks an
        /// extension from the format, with ".txt" for Unknown, so type Html and no file name give
        /// ".html". The description is passed through ConvertFromInvalidPathChars, the counterpart
        /// of the call Load applies.
        /// </summary>
        public string CreateFileName()
        {
            string extension = "";

            if (!string.IsNullOrEmpty(_fileName))
            {
                extension = Util.ExtractExtension(_fileName);
            }
            else
            {
                switch (_type)
                {
                    case RMPhraseType.RtfText:
                        extension = EXTENSION_RTF;
                        break;
                    case RMPhraseType.Text:
                        extension = EXTENSION_TXT;
                        break;
                    case RMPhraseType.Html:
                        extension = EXTENSION_HTML;
                        break;
                    default:
                        extension = EXTENSION_TXT;
                        break;
                }
            }
            return FILENAMEPREFIX_EBRIEF + InvalidPathChars.ConvertFromInvalidPathChars(_description) + extension;
        }

        #endregion

        #region static
        /// <summary>
        /// A missing file gives "". Otherwise the constructor loads the file, so a failing folder
        /// check or read throws instead of returning "".
        /// </summary>
        public static string GetPhraseHtml(string phraseFile)
        {
            RMPhrase phrase = null;

            if (File.Exists(phraseFile))
            {
                phrase = new RMPhrase(phraseFile);
                return phrase.ToHtml();
            }

            return "";
        }

        /// <summary>
        /// A null info gives "" without touching the file system.
        /// </summary>
        public static string GetPhraseHtml(RMPhraseInfo phraseInfo)
        {
            return (phraseInfo != null) ? GetPhraseHtml(phraseInfo.File) : "";
        }

        public static string GetPhraseText(string phraseFile)
        {
            RMPhrase phrase = null;

            if (File.Exists(phraseFile))
            {
                phrase = new RMPhrase(phraseFile);
                return phrase.ToText();
            }

            return "";
        }

        public static string GetPhraseText(RMPhraseInfo phraseInfo)
        {
            return (phraseInfo != null) ? GetPhraseText(phraseInfo.File) : "";
        }

        #endregion

    }
}
