/*
 * Shows a modal message dialog that renders the prompt as HTML in an embedded browser, with an
 * optional icon, checkbox and hosted control, and returns the checkbox state as its result. The
 * constructor converts the prompt into HTML-ready text. On Load, the document is written, the form
 * is sized to its content and link clicks are hooked, in that order, because the last two steps
 * read the written document. Navigation is cancelled except while the document is being written,
 * so links are started as processes instead. On closing, the temporary icon file is deleted and
 * DialogResult becomes Yes or No from the checkbox.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using galvolin.common.ramain;
using System.IO;
using System.Drawing.Imaging;

namespace galvolin.ui
{
    internal partial class xpInfoDialog : Form
    {
        /// <summary>
        /// Holds the converted prompt, which is inserted into the HTML body as is, so any markup it
        /// contains is rendered.
        /// </summary>
        private string m_Prompt = string.Empty;
        private XPInfoDialogIconEnum m_Icon;
        /// <summary>
        /// True only while initHTMLDocument writes the page; webBrowser1_Navigating cancels every
        /// navigation while it is false.
        /// </summary>
        private bool bNav = false;
        /// <summary>
        /// Stays empty unless an icon is saved; File.Exists returns false for an empty path, so
        /// closing then skips deletion.
        /// </summary>
        private string imgFile = "";
        /// <summary>
        /// Cleared for prompts starting with "#", which turns off the height cap in
        /// initSizeAndScrollbars.
        /// </summary>
        bool _do_resize = true;

        /// <summary>
        /// Builds only the designer layout, leaving the prompt empty and no title set.
        /// </summary>
        public xpInfoDialog()
        {
            InitializeComponent();
        }

        #region Konstruktoren
        public xpInfoDialog(
            string Prompt,
            string Title,
            XPInfoDialogIconEnum IconIndex,
            bool CheckBoxVisible,
            bool CheckBoxEnabled = true,
            string CheckBoxText = "no text")
        {
            InitializeComponent();

            Icon = ResUI.Huetchen_all_sizes;

            // A null Prompt throws here. For example, "#A\r\nB" becomes "A<br />B" with resizing
            // off; a lone "\n" is left unchanged.
            if (Prompt.StartsWith("#"))
            {
                m_Prompt = Prompt.Substring(1).Replace("\r\n", "<br />").Replace("\t", "<tab />");
                _do_resize = false; // if the prompt starts with # no resizing takes place => do not allow use of # on prompts where you need automatic resize
            }
            else
            {
                m_Prompt = Prompt.Replace("\r\n", "<br />").Replace("\t", "<tab />");
            }

            // übergebenen Text mit den Standard-HTML-Umbrüchen in <br>-Tags umwandeln
            Text = Title;
            m_Icon = IconIndex;
            // Visibility and enablement are set independently; a hidden, unchecked checkbox still
            // decides the result, which is then No.
            chkCheckbox.Enabled = CheckBoxEnabled;
            chkCheckbox.Visible = CheckBoxVisible;

            // Both null and the "no text" marker keep the checkbox caption loaded from the
            // resources.
            if (CheckBoxText != null && CheckBoxText != "no text")
            {
                chkCheckbox.Text = CheckBoxText;
            }
        }
        #endregion

        #region public Functions

        /// <summary>
        /// Ein UserControl zur Dialogseite hinzufügen.
        /// </summary>
        /// <param name="userControl">Einzubindendes Control.</param>
        /// <returns>true, wenn das Control hinzugefügt wurde.</returns>
        public bool AddControl(Control userControl)
        {
            // If the add throws, the exception is logged and false is returned; the XPInfo callers
            // ignore this value.
            bool bRet = false;
            try
            {
                pControlHost.Controls.Add(userControl);
                bRet = true;
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
            return bRet;
        }
        #endregion

        #region Form-Event- & Helper-Funktionen
        /// <summary>
        /// The order matters here: sizing and link hookup both read the document written by
        /// initHTMLDocument.
        /// </summary>
        private void MsgBox_Load(object sender, EventArgs e)
        {
            initHTMLDocument(getImage());
            initSizeAndScrollbars();
            initHTMLLinkClickEventHandling();
            BringToFront();
        }

        /// <summary>
        /// Stop maps to the shield system icon, and the two light values read image list entries 0
        /// and 1. Any other value yields null, so no image cell is written.
        /// </summary>
        private Image getImage()
        {
            try
            {
                Image img = m_Icon switch
                {
                    XPInfoDialogIconEnum.Asterisk => new Bitmap(SystemIcons.Asterisk.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Error => new Bitmap(SystemIcons.Error.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Exclamation => new Bitmap(SystemIcons.Exclamation.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Hand => new Bitmap(SystemIcons.Hand.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Information => new Bitmap(SystemIcons.Information.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Question => new Bitmap(SystemIcons.Question.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Stop => new Bitmap(SystemIcons.Shield.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.Warning => new Bitmap(SystemIcons.Warning.ToBitmap(), new Size(38, 38)),
                    XPInfoDialogIconEnum.LightOff => new Bitmap(imgIcons.Images[0], new Size(38, 38)),
                    XPInfoDialogIconEnum.LightOn => new Bitmap(imgIcons.Images[1], new Size(38, 38)),
                    _ => null,
                };
                return img;
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
                return null;
            }
        }

        private void initHTMLDocument(Image pImage)
        {
            try
            {
                bNav = true; //um auf einmal navigieren zu können, muss die form sich selbst als default-URL haben
                // Gives the browser a document for the Write call below; bNav keeps this
                // navigation from being cancelled.
                webBrowser1.DocumentText = "";

                //Body mit der aktuellen Windows-Steuerelementfarbe belegen und rundum kalibrieren
                string temp = "<!DOCTYPE HTML PUBLIC \"-//W3C//DTD HTML 4.01 Transitional//EN\" \"http://www.w3.org/TR/html4/loose.dtd\">";
                // Masking with 0xFFFFFF drops the alpha byte, and "X6" pads to six hex digits, so
                // an ARGB of FFF0F0F0 becomes "F0F0F0".
                temp += "<html><body bgcolor=\"#" +
                    ((int)SystemColors.Control.ToArgb() & 0xFFFFFF).ToString("X6") +
                    "\" " + "style=\"margin:0 0 0 0px; background-color:" +
                    ((int)SystemColors.Control.ToArgb() & 0xFFFFFF).ToString("X6") +
                    ";\">";

                //font-size-Definition als Lösung für mit der font-size-Property nacher nicht beeinflusste kleine Schrift
                temp += "<div style=\"font-size:12px; font-family:arial;\"><table border=0 padding=0><tr><td valign=\"top\">";

                if (pImage != null)
                {
                    // The icon is saved as a PNG at a unique temp path that the img tag
                    // references; xpInfoDialog_FormClosing deletes that path.
                    imgFile = Path.GetTempFileName() + ".png";
                    pImage.Save(imgFile, ImageFormat.Png);
                    temp += "<img src=\"" + imgFile + "\" style=\"margin-right:20px; margin-bottom:20px;\" align=\"left\" /></td><td>";
                }
                temp += m_Prompt;

                //Body beenden
                temp += "</td></tr></table></div></body></html>";
                // Calling DoEvents around the write processes pending browser messages before bNav
                // is cleared and before Load goes on to measure the page.
                Application.DoEvents();
                webBrowser1.Document.Write(temp);
                Application.DoEvents();
                bNav = false;
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }

        }

        private void initSizeAndScrollbars()
        {
            try
            {
                HtmlDocument doc = webBrowser1.Document;
                // Worked example: content of 300x500 with resizing on is capped to 392 and
                // scrollbars are enabled, so the form becomes 328 x (487 + host height). With a
                // "#" prompt, the height of 500 is kept, giving 595 plus the host height.
                Size sz = doc.Body.ScrollRectangle.Size;
                if (_do_resize && sz.Height > 392)
                {
                    sz.Height = 392;
                    webBrowser1.ScrollBarsEnabled = true;
                    Application.DoEvents();
                }

                Size = new Size(sz.Width + 28, sz.Height + 95 + pControlHost.Height);
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }
        private void initHTMLLinkClickEventHandling()
        {
            try
            {
                // Only anchors present right after the write get element_Click attached.
                HtmlElementCollection linksCollection = webBrowser1.Document.Links;

                foreach (HtmlElement link in linksCollection)
                {
                    link.Click += new HtmlElementEventHandler(element_Click);
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }

        }
        #endregion

        private void xpsAbschluss1_ButtonOKClick(object sender, EventArgs e)
        {
            Close();
        }

        private void xpsAbschluss1_ButtonAbbruchClick(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Runs on every close path (OK, Abbruch, Escape, title bar), so the result depends only on
        /// the checkbox.
        /// </summary>
        private void xpInfoDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                if (File.Exists(imgFile))
                {
                    File.Delete(imgFile);
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }

            if (chkCheckbox.Checked)
            {
                DialogResult = DialogResult.Yes;
            }
            else
            {
                DialogResult = DialogResult.No;
            }
        }

        /// <summary>
        /// Outside initHTMLDocument, every navigation is cancelled and its URL is passed to
        /// Process.Start.
        /// </summary>
        private void webBrowser1_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
            try
            {
                e.Cancel = !bNav;
                if (e.Cancel)
                {
                    System.Diagnostics.Process.Start(e.Url.ToString());
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }
        private void element_Click(object sender, HtmlElementEventArgs e)
        {
            try
            {
                HtmlElement link = (HtmlElement)sender;

                //Wert des href-Attributs holen
                string params1 = link.GetAttribute("href");
                // Example: an href of "C:\app.exe?params=-x%201" unescapes to
                // "C:\app.exe?params=-x 1" and splits at '?' into program "C:\app.exe" and
                // arguments "-x 1". An href without "?params=" is started as is, still escaped.
                if (!string.IsNullOrEmpty(params1))
                {
                    string sURL_Params = Uri.UnescapeDataString(params1);
                    if (!string.IsNullOrEmpty(sURL_Params) && !sURL_Params.Contains("?params="))
                    {
                        // $$ Internetanwendungen (ie nicht) starten
                        System.Diagnostics.Process.Start(params1);
                    }
                    else
                    {
                        string[] strParams = sURL_Params.Split('?');
                        string sParams = strParams[1].ToLower().StartsWith("params=") ? strParams[1].Substring(7) : // remove "params="
                            strParams[1];

                        string sProg = strParams[0];
                        // $$ Programmstart mit Aufrufparametern
                        System.Diagnostics.Process.Start(sProg, sParams);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        private void xpInfoDialog_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape)
            {
                Close();
            }
        }

        private void xpInfoDialog_Shown(object sender, EventArgs e)
        {
            // The Tab keystroke is sent first, then focus is put on the OK button explicitly.
            SendKeys.SendWait("{TAB}");
            xpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Focus();
        }

        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            // When the menu help setting contains the position-dialog flag, the form's vertical
            // centre is placed at one third of the working-area height. For example, a 1080
            // working area and Height 487 give Top = Y + 360 - 243 = Y + 117, clamped at 0.
            // Because base.OnShown raises Shown first, the focus handling runs before this move.
            if (RARuntime.Instance.get_RADat(RADAT.MENÜHILFE).Contains(RADAT.MENUEHILFE_POSDIALOG))
            {
                try
                {
                    Screen currentscreen = Screen.FromPoint(this.Location);
                    Top = currentscreen.Bounds.Y + (currentscreen.WorkingArea.Height / 3 - Height / 2);
                    if (Top < 0)
                    {
                        Top = 0;
                    }
                }
                catch
                {
                    // don't do anything in case screen location cannot be determined
                }
            }
        }
    }

    #region internal Classes
    /// <summary>
    /// Hosts the control added by AddControl; its height is added to the dialog height. FixedWidth
    /// and FixedHeight mark the panel as keeping a fixed size when auto-scaled.
    /// </summary>
    class NoScalePanel : Panel
    {
        public NoScalePanel()
        {
            SetStyle(ControlStyles.FixedWidth | ControlStyles.FixedHeight, true);
        }
    }
    #endregion
}
