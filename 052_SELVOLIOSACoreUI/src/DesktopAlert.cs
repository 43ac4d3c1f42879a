/*
 * Wraps an Infragistics UltraDesktopAlert so callers can pop up info and error notifications built
 * from plain text. Each public Show method normalizes the message with GetText, HTML-encodes
 * caption and message with EncodeHtml, and wraps them in colored font markup. The result goes down
 * the ShowDesktopAlert overload chain to the one overload that builds the window info and calls
 * Show on the shared component. When a linked alert is clicked, the component's own link opening
 * is suppressed, and the href plus any attached data are raised again through LinkClicked as a
 * LinkClickedEventArgs.
 */
using System;
using System.ComponentModel;

using Infragistics.Win.Misc;
using SELVOLIO.SA.Core.Common;


namespace SELVOLIO.SA.Core.UI
{
    public class DesktopAlert
    {
        #region Members

        /// <summary>
        /// The single underlying alert component. Every alert shown by this instance goes through
        /// it, and ShowDesktopAlert reconfigures it on each call.
        /// </summary>
        private UltraDesktopAlert _desktopAlert = null;

        #endregion

        #region Constructors

        public DesktopAlert()
            : this(null)
        {

        }

        /// <summary>
        /// When a container is given, the component is created inside it and is disposed along with
        /// that container; otherwise it stands alone.
        /// </summary>
        public DesktopAlert(IContainer container)
        {
            if (container != null)
                _desktopAlert = new UltraDesktopAlert(container);
            else
                _desktopAlert = new UltraDesktopAlert();
            // Subscribing here routes every link click on this component into LinkClicked; see
            // DesktopAlert_DesktopAlertLinkClicked.
            _desktopAlert.DesktopAlertLinkClicked += new DesktopAlertLinkClickedHandler(DesktopAlert_DesktopAlertLinkClicked);
            // Sets the library's tooltip texts for the Office2007 caption and text link elements
            // to empty strings through the resource customizer, so hovering a link shows no
            // tooltip text.
            Infragistics.Win.Misc.Resources.Customizer.SetCustomizedString("DesktopAlertLinkUIElement_Caption_ToolTipText_Office2007", string.Empty);
            Infragistics.Win.Misc.Resources.Customizer.SetCustomizedString("DesktopAlertLinkUIElement_Text_ToolTipText_Office2007", string.Empty);
        }

        #endregion

        #region Events
        public event EventHandler<LinkClickedEventArgs> LinkClicked;

        /// <summary>
        /// Wraps the clicked href and the alert's attached data in a LinkClickedEventArgs and
        /// raises LinkClicked through EventHelper.
        /// </summary>
        private void FireLinkClicked(string href, object data)
        {
            EventHelper.FireEvent(LinkClicked, this, new LinkClickedEventArgs(href, data));
        }
        #endregion

        #region Properties
        /// <summary>
        /// Exposes the component for further configuration; ShowDesktopAlert uses whatever instance
        /// is set here at the time of the call.
        /// </summary>
        public UltraDesktopAlert DesktopAlertObject
        {
            get
            {
                return _desktopAlert;
            }
            set
            {
                _desktopAlert = value;
            }
        }
        #endregion

        #region event handling
        /// <summary>
        /// Turning OpenLink off stops the component from opening the href itself. Instead, the href
        /// and the Data that ShowDesktopAlert stored on the alert window are handed to LinkClicked
        /// subscribers.
        /// </summary>
        void DesktopAlert_DesktopAlertLinkClicked(object sender, DesktopAlertLinkClickedEventArgs e)
        {
            e.LinkClickedArgs.OpenLink = false;

            FireLinkClicked(e.LinkClickedArgs.LinkRef, e.WindowInfo.Data);
        }
        #endregion

        #region methods
        /// <summary>
        /// Uses the caption "Hinweis" and shows no image, unlike the href overloads, which show the
        /// information icon.
        /// </summary>
        public void ShowInfo(string message)
        {
            ShowInfo("Hinweis", false, message);
        }

        public void ShowInfo(string caption, bool captionIsHtml, string message)
        {
            // GetText must run before EncodeHtml. It only inserts plain spaces, and encoding
            // afterwards makes angle brackets in the message display as text.
            message = GetText(message);

            // When captionIsHtml is true, the caption is passed through untouched, so the caller
            // supplies its markup and encoding.
            if (!captionIsHtml)
            {
                caption = "<font color=\"blue\"><b>" + EncodeHtml(caption) + "</b></font>";
            }

            string htmlText = "<p><font color=\"black\">" + EncodeHtml(message) + "</font></p>";
            string footer = "";
            System.Drawing.Image image = null;

            ShowDesktopAlert(caption, htmlText, footer, image);
        }

        /// <summary>
        /// With a non-empty href, both caption and body are wrapped in the same anchor, so clicking
        /// either one raises LinkClicked with that href.
        /// </summary>
        public void ShowInfo(string caption, bool captionIsHtml, string message, string href)
        {
            message = GetText(message);

            if (!captionIsHtml)
            {
                caption = "<font color=\"blue\"><b>" + EncodeHtml(caption) + "</b></font>";
            }

            string htmlText = string.Format("<p><font color=\"black\">{0}</font></p>", EncodeHtml(message));
            string footer = "";

            if (!string.IsNullOrEmpty(href))
            {
                caption = string.Format("<a href=\"{0}\">{1}</a>", href, caption);
                htmlText = string.Format("<a href=\"{0}\">{1}</a>", href, htmlText);
                footer = "";
            }
            System.Drawing.Image image = Properties.Resources.o_information_blue_32x32;

            // EncodeHtml turns every '<' in the message into "&lt;", so "<a href" can only come
            // from the wrapper above. TreatTextAsLink is therefore true exactly when href is
            // non-empty.
            ShowDesktopAlert(caption, htmlText, footer, image, htmlText.ToLower().Contains("<a href"));
        }

        /// <summary>
        /// Works like the href overload, but also stores data on the alert window so it comes back
        /// in LinkClicked. A non-null data makes the text act as a link even without an href.
        /// </summary>
        public void ShowInfo(string caption, bool captionIsHtml, string message, string href, object data)
        {
            message = GetText(message);

            if (!captionIsHtml)
            {
                caption = "<font color=\"blue\"><b>" + EncodeHtml(caption) + "</b></font>";
            }

            string htmlText = string.Format("<p><font color=\"black\">{0}</font></p>", EncodeHtml(message));
            string footer = "";

            if (!string.IsNullOrEmpty(href))
            {
                caption = string.Format("<a href=\"{0}\">{1}</a>", href, caption);
                htmlText = string.Format("<a href=\"{0}\">{1}</a>", href, htmlText);
                footer = "";
            }
            System.Drawing.Image image = Properties.Resources.o_information_blue_32x32;

            ShowDesktopAlert(caption, htmlText, footer, image, data, htmlText.ToLower().Contains("<a href") || data != null);
        }

        /// <summary>
        /// Uses the caption "Fehler". The three-argument error overload differs from its ShowInfo
        /// counterpart only in the red caption color.
        /// </summary>
        public void ShowError(string message)
        {
            ShowError("Fehler", false, message);
        }

        public void ShowError(string caption, bool captionIsHtml, string message)
        {
            message = GetText(message);

            if (!captionIsHtml)
            {
                caption = "<font color=\"red\"><b>" + EncodeHtml(caption) + "</b></font>";
            }

            string htmlText = "<p><font color=\"black\">" + EncodeHtml(message) + "</font></p>";
            string footer = "";
            System.Drawing.Image image = null;

            ShowDesktopAlert(caption, htmlText, footer, image);
        }

        private void ShowDesktopAlert(string caption, string htmlText, string footer, System.Drawing.Image image)
        {
            ShowDesktopAlert(caption, htmlText, footer, image, null, false);
        }

        private void ShowDesktopAlert(string caption, string htmlText, string footer, System.Drawing.Image image, bool treatTextAsLink)
        {
            ShowDesktopAlert(caption, htmlText, footer, image, null, treatTextAsLink);
        }

        /// <summary>
        /// The only overload that touches the component; the shorter overloads fill in null data
        /// and a link flag. Component-level settings such as animation, trimming and
        /// TreatTextAsLink are reassigned on every call, so the values from the latest call are the
        /// ones set.
        /// </summary>
        private void ShowDesktopAlert(string caption, string htmlText, string footer, System.Drawing.Image image, object data, bool treatTextAsLink)
        {
            UltraDesktopAlertShowWindowInfo info = new UltraDesktopAlertShowWindowInfo();
            // HtmlEncode leaves line breaks in place, so each "\r\n" in the body becomes an HTML
            // line break here. The caption is not converted.
            htmlText = htmlText.Replace("\r\n", "<br />");

            info.Caption = caption;
            info.Text = htmlText;
            info.FooterText = footer;
            info.Image = image;
            info.PinButtonVisible = true;
            info.Pinned = false;
            info.ScreenPosition = Infragistics.Win.Misc.ScreenPosition.DynamicResolver;
            info.Data = data;

            // This later assignment replaces DynamicResolver above, so alerts open at the bottom
            // right.
            info.ScreenPosition = ScreenPosition.BottomRight;
            _desktopAlert.AnimationScrollDirectionShow = AnimationScrollDirection.Vertical;
            _desktopAlert.AnimationStyleShow = AnimationStyle.EaseOut;
            _desktopAlert.Appearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisWord;
            _desktopAlert.TextAppearance.TextTrimming = Infragistics.Win.TextTrimming.EllipsisWord;
            _desktopAlert.TreatTextAsLink = treatTextAsLink ? Infragistics.Win.DefaultableBoolean.True : Infragistics.Win.DefaultableBoolean.False;

            // Several alerts open at the same time are arranged in cascade style.
            _desktopAlert.MultipleWindowDisplayStyle = MultipleWindowDisplayStyle.Cascade;
            _desktopAlert.Show(info);
        }

        /// <summary>
        /// Breaks any space-separated word longer than 30 characters by inserting a space after its
        /// 29th character and recursing on the result. Runs of spaces collapse to one because empty
        /// entries are dropped. Example: a 65-character word becomes 29 + space + 36, and the
        /// 36-character tail is split again into 29 and 7. The text must not be null, because Split
        /// is called on it.
        /// </summary>
        private string GetText(string text)
        {
            string[] words = text.Split(" ".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            // UltraDesktopAlert does not shrink words with more than
            // 30 chars, so insert spaces in those words ...
            for (int i = 0; i < words.Length; ++i)
            {
                if (words[i].Length > 30)
                {
                    words[i] = words[i].Insert(29, " ");
                    // The recursive call splits the word at the new space, so only a tail still
                    // longer than 30 characters is broken again. Each pass shortens it by 29, so
                    // the recursion ends.
                    words[i] = GetText(words[i]);
                }
            }

            return string.Join(" ", words);
        }

        private static string EncodeHtml(string text)
        {
            // Null and empty input both yield an empty string without calling HtmlEncode.
            if (string.IsNullOrEmpty(text))
                return "";

            // Encodes standard entities, then writes every non-ASCII char as a numeric reference,
            // e.g. "ä" (228) becomes "&#228;".
            char[] values = System.Web.HttpUtility.HtmlEncode(text).ToCharArray();

            // Capacity is an estimate of the length plus ten percent; for example, 200 characters
            // reserve 220. The builder grows if entities need more.
            System.Text.StringBuilder sb = new System.Text.StringBuilder(text.Length + (int)(text.Length * 0.1));

            foreach (char letter in values)
            {
                int value = Convert.ToInt32(letter);

                if (value > 127)
                    sb.AppendFormat("&#{0};", value);
                else
                    sb.Append(letter);
            }

            return sb.ToString();
        }
        #endregion
    }

    #region Nested Classes
    /// <summary>
    /// Carries the href and data of a clicked alert; both are set only through the constructors.
    /// </summary>
    public class LinkClickedEventArgs : EventArgs
    {
        #region Properties
        public string HRef { get; private set; }

        public object Data { get; private set; }
        #endregion

        #region Constructors
        /// <summary>
        /// The parameterless form yields an empty href and null data.
        /// </summary>
        public LinkClickedEventArgs()
            : this("", null)
        {
        }

        public LinkClickedEventArgs(string href, object data)
        {
            HRef = href;
            Data = data;
        }
        #endregion
    }
    #endregion
}
