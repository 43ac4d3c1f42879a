/*
 * Hosts one file preview at a time and picks a viewer by file extension: PDFs use a PDF view
 * control, RTF a read-only RichTextBox, images a zoomable picture box, HTML and plain text a
 * WebBrowser, and anything else a fallback viewer. Each viewer is created on first use, kept in a
 * five-slot array of ViewInfo entries and shown by bringing it to the front, so the ViewInfo in
 * _currentViewInfo decides what the next close has to release. Every PreviewFile call first closes
 * the current preview, which copies the live viewer's settings back into Settings before clearing
 * it. Encrypted PDFs go through the RequestPassword event and, failing that, an inline password
 * panel whose OK button resumes the load. Errors and messages are written as small HTML pages into
 * the browser viewer.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.IO;
using System.Net;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.Xml.Schema;
using SELVOLIO.SA.Central;
using SELVOLIO.SA.Central.Data;
using SELVOLIO.SA.Central.Data.PDF;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Core.UI;
using SELVOLIO.SA.Controls.Preview;

using Util = SELVOLIO.SA.Core.Util;

namespace SELVOLIO.SA.Controls {
    /// <summary>
    /// User control that swaps between lazily created viewer controls and overlays a password panel
    /// and a PDF/A banner on top of them.
    /// </summary>
    public class PreviewControl : UserControl
    {
        private Panel pnlDocumentPassword;
        private Panel pnlExtraInfo;
        private Label lblText;
        private Infragistics.Win.UltraWinEditors.UltraTextEditor txtPassword;
        private Infragistics.Win.Misc.UltraButton cmdPWOK;
        private Infragistics.Win.Misc.UltraLabel lblImage;
        private Infragistics.Win.Misc.UltraLabel lblMessage;
        /// <summary>
        /// One entry per viewer type, filled by the GetOrInitializeViewInfo methods at fixed slots:
        /// 0 unknown, 1 PDF, 2 RTF, 3 image, 4 HTML.
        /// </summary>
        private ViewInfo[] _viewInfos = null;
        /// <summary>
        /// The viewer now on screen; set by ShowPreview and reset to null by CloseCurrentPreview.
        /// </summary>
        private ViewInfo _currentViewInfo = null;
        /// <summary>
        /// Never null once constructed: InitializeVariables creates it and the Settings setter
        /// replaces null with defaults.
        /// </summary>
        private PreviewControl.PreviewControlSettings _settings = null;
        private IContainer components = null;
        /// <summary>
        /// Raised for encrypted PDFs so a host can supply the password before the inline panel is
        /// shown.
        /// </summary>
        public event EventHandler<RequestPasswordEventArgs> RequestPassword;

        /// <summary>
        /// The assembly resolver is set up before InitializeComponent, so it has run before any
        /// designer control is created; variables come before InitializeControl.
        /// </summary>
        public PreviewControl() {
            Selvolio.Common.AssemblyResolveHelper.AssemblyResolver.Init();
            InitializeComponent();
            InitializeVariables();
            InitializeControl();
        }

        /// <summary>
        /// Closes any open preview when the object is finalized; CleanUp discards any exception
        /// this raises.
        /// </summary>
        ~PreviewControl() {
            CleanUp();
        }

        /// <summary>
        /// Routes through MiniFireEvent, so control subscribers are called on their own thread and
        /// ones without a window handle are skipped.
        /// </summary>
        protected void FireRequestPassword(RequestPasswordEventArgs ea) {
            MiniFireEvent(RequestPassword, this, ea);
        }

        /// <summary>
        /// Null when no preview is shown.
        /// </summary>
        public Control CurrentViewControl {
            get { return (_currentViewInfo != null) ? _currentViewInfo.ViewControl : null; }
        }

        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        public PreviewControlSettings Settings {
            get { return _settings; }
            // A null assignment is replaced by a fresh default instance, so callers can read
            // Settings.HTML and the others without null checks.
            set { _settings = value ?? new PreviewControlSettings(); }
        }

        private void PreviewControl_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e) {
        }

        /// <summary>
        /// Resumes a PDF load after the user typed a password into the inline panel.
        /// </summary>
        private void cmdPWOK_Click(object sender, EventArgs e) {
            // The Return handler in the password box calls PerformClick, so this guard ignores
            // clicks while no password is being asked for.
            if (!pnlDocumentPassword.Visible) return;

            // The view info was parked in the panel's Tag by ShowPasswordDialog; the panel is
            // cleared and hidden before the retry so a new request can reuse it.
            var viewInfo = pnlDocumentPassword.Tag as ViewInfo;
            var pw = txtPassword.Text;
            txtPassword.Text = "";
            pnlDocumentPassword.Visible = false;
            pnlDocumentPassword.Tag = null;
            // autoPassword is false here, so a wrong typed password ends in the error text rather
            // than reopening the panel.
            PreviewFile_PDF2(viewInfo, pw, false);
        }

        private void InitializeControl() {
            try {
                // Any failure while wiring the password box is swallowed, so the control still
                // constructs without the Return shortcut.
                PasswordRevealEditorButton.InitializePasswordTextBox(txtPassword, true, false);
                txtPassword.KeyUp += (s1, e1) => {
                    if (e1.KeyCode == Keys.Return) {
                        e1.Handled = true;
                        // Marking the key handled and suppressing it keeps Return from reaching
                        // the editor after it has triggered OK.
                        e1.SuppressKeyPress = true;
                        cmdPWOK.PerformClick();
                    }
                };
            }
            catch { }
        }

        private void InitializeVariables() {
            _settings = new PreviewControlSettings();
            // Five slots, one for each viewer type in the order the GetOrInitializeViewInfo
            // methods store them.
            _viewInfos = new ViewInfo[5];
        }

        /// <summary>
        /// Unlike the other viewers, an existing PDF entry is never reused: its view and document
        /// are closed and a new view control is created, added and stored in slot 1 on every call.
        /// </summary>
        private ViewInfo GetOrInitializeViewInfo_PDF() {
            var viewInfo = GetViewInfo(ViewControlType.PDF);

            if (viewInfo != null) {
                PDFTronViewCtrlHelper.CloseView(viewInfo.ViewControl);
                PDFTronHelper.ClosePDFDoc(viewInfo.ViewDocument);
                viewInfo = null;
            }

            if (viewInfo == null) {
                var viewCtrlObj = PDFTronViewCtrlHelper.CreateViewCtrlExObject();
                Controls.Add(viewCtrlObj as Control);
				PDFTronViewCtrlHelper.SetViewCtrlExProperties(viewCtrlObj);
                // GetViewInfo finds this entry again only because slot 1 equals the integer value
                // of ViewControlType.PDF; the same holds for every slot below.
                _viewInfos[1] = viewInfo = new ViewInfo(ViewControlType.PDF, viewCtrlObj as Control, null);
            }

            return viewInfo;
        }

        /// <summary>
        /// Creates the read-only RichTextBox once and keeps it in slot 2 for all later RTF
        /// previews.
        /// </summary>
        private ViewInfo GetOrInitializeViewInfo_RTF() {
            var viewInfo = GetViewInfo(ViewControlType.RTF);

            if (viewInfo == null) {
                var rtb = new RichTextBox();
                rtb.BackColor = Color.White;
                rtb.BorderStyle = BorderStyle.None;
                rtb.Dock = DockStyle.Fill;
                rtb.Location = new Point(237, 42);
                rtb.Name = "richTextBox1";
                rtb.ReadOnly = true;
                rtb.ShortcutsEnabled = false;
                rtb.Size = new Size(77, 86);
                rtb.TabIndex = 0;
                rtb.TabStop = false;
                rtb.Text = "";

                Controls.Add(rtb);
                _viewInfos[2] = viewInfo = new ViewInfo(ViewControlType.RTF, rtb, null, "", 20);
            }

            return viewInfo;
        }

        /// <summary>
        /// Creates the picture box once and keeps it in slot 3.
        /// </summary>
        private ViewInfo GetOrInitializeViewInfo_Image() {
            var viewInfo = GetViewInfo(ViewControlType.Image);

            if (viewInfo == null) {
                var pb = new PictureBoxEx();
                pb.BackColor = Color.Gray;
                pb.Dock = DockStyle.Fill;
                pb.Location = new Point(0, 0);
                pb.Name = "pictureBoxEx1";
                pb.Size = new Size(350, 450);
                pb.TabIndex = 0;
                pb.TabStop = false;

                Controls.Add(pb);
                _viewInfos[3] = viewInfo = new ViewInfo(ViewControlType.Image, pb, null);
            }

            return viewInfo;
        }

        /// <summary>
        /// Creates the browser once, keeps it in slot 4 and returns only after it has finished
        /// loading a blank page.
        /// </summary>
        private ViewInfo GetOrInitializeViewinfo_HTML() {
            var viewInfo = GetViewInfo(ViewControlType.HTML);
            var documentLoaded = false;

            if (viewInfo == null) {
                var wb = new WebBrowser();
                wb.AllowWebBrowserDrop = false;
                wb.Dock = DockStyle.Fill;
                // The lambda captures the local flag, so only this first load ends the wait loop
                // below.
                wb.DocumentCompleted += (s1, e1) => {
                    documentLoaded = true;
                };
                // Context menu and shortcuts are read from Settings.HTML only when the browser is
                // created; later changes reach an existing browser only through property calls.
                wb.IsWebBrowserContextMenuEnabled = _settings.HTML.AllowWebBrowserContextMenu;
                wb.Location = new Point(0, 0);
                wb.MinimumSize = new Size(20, 20);
                wb.Name = "webBrowser1";
                wb.ScriptErrorsSuppressed = true;
                wb.Size = new Size(350, 450);
                wb.TabIndex = 0;
                wb.TabStop = false;
                // Stays hidden until ShowPreview makes it visible.
                wb.Visible = false;
                wb.WebBrowserShortcutsEnabled = _settings.HTML.AllowWebBrowserShortcuts;

                Controls.Add(wb);
                _viewInfos[4] = viewInfo = new ViewInfo(ViewControlType.HTML, wb, null);

                wb.Navigate("about:blank");
                // Pumps window messages every 25 ms until DocumentCompleted fires, so wb.Document
                // exists when PreviewTextOnly writes into it right after this returns.
                while (!documentLoaded) { Application.DoEvents(); System.Threading.Thread.Sleep(25); }
            }

            return viewInfo;
        }

        /// <summary>
        /// Creates the fallback viewer once and keeps it in slot 0.
        /// </summary>
        private ViewInfo GetOrInitializeViewInfo_Unknown() {
            var viewInfo = GetViewInfo(ViewControlType.Unknown);

            if (viewInfo == null) {
                var fv = new UnknownFileViewer();
                fv.BackColor = Color.White;
                fv.BorderStyle = BorderStyle.None;
                fv.Dock = DockStyle.Fill;
                fv.Location = new Point(237, 42);
                fv.Name = "unknownFileViewer1";
                fv.Size = new Size(77, 86);
                fv.TabIndex = 0;
                fv.TabStop = false;
                fv.Text = "";

                Controls.Add(fv);
                _viewInfos[0] = viewInfo = new ViewInfo(ViewControlType.Unknown, fv, null, "", 20);
            }

            return viewInfo;
        }

        /// <summary>
        /// Gives focus to the visible viewer, or to the control itself when nothing is shown.
        /// </summary>
        public bool Focus() {
            var cc = CurrentViewControl;
            if (cc != null) {
                if (cc is PDFTron_PDFViewCtrlEx) {
                    // The cast makes the call bind to the PDF view type's own Focus member instead
                    // of Control.Focus.
                    return ((PDFTron_PDFViewCtrlEx)cc).Focus();
                }
                else {
                    return cc.Focus();
                }
            }
            else {
                return base.Focus();
            }
        }

        /// <summary>
        /// Returns null for a type whose viewer has not been created yet.
        /// </summary>
        public Control GetViewControl(ViewControlType type) {
            var viewInfo = GetViewInfo(type);
            return (viewInfo != null) ? viewInfo.ViewControl : null;
        }

        public void PreviewFile(string file) { PreviewFile(file, ""); }
        /// <summary>
        /// Always closes the current preview first; a null or empty path hides every viewer, and a
        /// missing file shows an error text instead.
        /// </summary>
        public void PreviewFile(string file, string password) {
            CloseCurrentPreview();

            if (string.IsNullOrEmpty(file)) {
                HideAllPreviews();
                return;
            }

            if (!File.Exists(file)) {
                PreviewTextOnly("Datei existiert nicht:" + "\r\n\r\n" + file, true);
                return;
            }

            // The case labels include the leading dot and are matched after lowering, so
            // "Scan.TIFF" gives ".tiff" and goes to the image viewer.
            var extension = Util.ExtractExtension(file);

            try {
                switch (extension.ToLower()) {
                    case ".pdf":
                        PreviewFile_PDF1(file, password);
                        break;
                    case ".rtf":
                        PreviewFile_RTF(file, password);
                        break;
                    case ".tif":
                    case ".tiff":
                    case ".jpg":
                    case ".jpeg":
                    case ".png":
                    case ".bmp":
                    case ".gif":
                    case ".exif":
                        PreviewFile_Image(file, password);
                        break;
                    case ".htm":
                    case ".html":
                    // Text, XML and log files are also shown by the browser viewer.
                    case ".txt":
                    case ".xml":
                    case ".log":
                        PreviewFile_HTML(file, password);
                        break;
                    default:
                        PreviewFile_Unknown(file, password);
                        break;
                }
            }
            catch (Exception ex) { PreviewTextOnly("Fehler beim Anzeigen einer Datei: " + ex.Message + "\r\n\r\nDatei: " + file, true); }
        }

        /// <summary>
        /// First stage of a PDF load: opens the document, attaches it to a fresh view and settles
        /// the password before PreviewFile_PDF2 displays it.
        /// </summary>
        private void PreviewFile_PDF1(string file, string password) {
            var viewInfo = GetOrInitializeViewInfo_PDF();

            var eventArgs = new RequestPasswordEventArgs(file, password, !string.IsNullOrEmpty(password));
            object pdfDoc = null;
            pdfDoc = PDFTronHelper.CreatePDFDocObject(file);

            viewInfo.ViewDocument = pdfDoc;
            viewInfo.PreviewFile = file;

            // For an encrypted file, subscribers are asked only if the args are not already
            // handled; still unhandled means the inline password panel, handled with a null
            // password means the load is refused.
            if (PDFTronHelper.IsEncrypted(pdfDoc)) {
                if (!eventArgs.Handled) {
                    FireRequestPassword(eventArgs);
                }

                if (!eventArgs.Handled) {
                    ShowPasswordDialog(viewInfo, "", false);
                    return;
                }
                else if (eventArgs.Password == null) {
                    PreviewTextOnly("Falsches Passwort", true);
                    return;
                }
            }

            // The third argument records whether the caller passed a non-empty password, so a
            // wrong one reopens the panel with a second-chance message instead of failing.
            PreviewFile_PDF2(viewInfo, eventArgs.Password, !string.IsNullOrEmpty(password));
        }

        /// <summary>
        /// Second stage of a PDF load, shared by the first open and the password panel's OK button.
        /// </summary>
        private void PreviewFile_PDF2(ViewInfo viewInfo, string password, bool autoPassword) {
            if (viewInfo == null) {
                PreviewTextOnly("Invalid data (ViewInfo null)", true);
                return;
            }

            var pdfDoc = viewInfo.ViewDocument;
            var c = viewInfo.ViewControl;

            // A non-null password goes to the standard security handler; with null the default
            // handler is tried, and failure there ends in an authentication error text.
            if (password != null) {
                if (!PDFTronHelper.InitStdSecurityHandler(pdfDoc, password)) {
                    // Example: PreviewFile("a.pdf", "x") with a wrong "x" arrives here with
                    // autoPassword true and shows the panel prefilled with "x".
                    if (autoPassword) {
                        ShowPasswordDialog(viewInfo, password, true);
                    }
                    else {
                        PreviewTextOnly("Falsches Passwort", true);
                    }
                    return;
                }
            }
            else if (!PDFTronHelper.InitSecurityHandler(pdfDoc)) {
                PreviewTextOnly("PDF document authentication error", true);
                return;
            }

            if (c != null) {
                PDFTronViewCtrlHelper.SetPagePresentationMode(c, pdfDoc);

                // The PDF/A banner is shown only for PDF/A documents and is docked on top above
                // the view.
                var isPDF_A = false;
                isPDF_A = PDFTronHelper.IsPDF_A(pdfDoc);
                pnlExtraInfo.Visible = isPDF_A;
                pnlExtraInfo.BringToFront();
                pnlExtraInfo.Dock = DockStyle.Top;

                // The view is shown before the document and the saved PDF settings are applied to
                // it.
                ShowPreview(viewInfo);
                PDFTronViewCtrlHelper.SetViewCtrlDoc(c, pdfDoc);
                PDFTronViewCtrlHelper.SetViewCtrlSettings(c, _settings.PDF);
            }
        }

        /// <summary>
        /// Shows the viewer first, then applies the saved zoom factor and loads the file as rich
        /// text.
        /// </summary>
        private void PreviewFile_RTF(string file, string password) {
            var viewInfo = GetOrInitializeViewInfo_RTF();
            var rtb = viewInfo.ViewControl as RichTextBox;
            var uFile = file;
            
            ShowPreview(viewInfo);

            viewInfo.ViewDocument = uFile;
            viewInfo.PreviewFile = file;

            rtb.ZoomFactor = (float)_settings.RTF.Zoomfactor;
			rtb.LoadFile(uFile, RichTextBoxStreamType.RichText);
        }
        
        /// <summary>
        /// Loads the image and zooms it so its height fills the viewer.
        /// </summary>
        private void PreviewFile_Image(string file, string password) {
            var viewInfo = GetOrInitializeViewInfo_Image();
            var pb = viewInfo.ViewControl as PictureBoxEx;
            var uFile = file;
            
            ShowPreview(viewInfo);

            viewInfo.ViewDocument = uFile;
            viewInfo.PreviewFile = file;

			// The file is read into a temporary Bitmap and copied; disposing the temporary
			// releases the file, which GDI+ otherwise keeps open for the lifetime of the bitmap.
			using (Bitmap b = new Bitmap(uFile)) {
				pb.Image = new Bitmap(b);
			}
			// Height ratio of control to image: a 450-pixel-high box showing a 900-pixel-high
			// image gets 0.5.
			pb.ZoomFactor = (float)pb.Height / (float)pb.Image.Height;
		}

        private void PreviewFile_HTML(string file, string password) {
            var viewInfo = GetOrInitializeViewinfo_HTML();
            var wb = viewInfo.ViewControl as WebBrowser;
            var uFile = file;
            
            ShowPreview(viewInfo);

            viewInfo.ViewDocument = uFile;
            viewInfo.PreviewFile = file;

            // The false argument keeps navigation inside this browser instead of a new window.
            wb.Navigate(uFile, false);
        }

        /// <summary>
        /// Hands the path to the fallback viewer, which decides how to present it.
        /// </summary>
        private void PreviewFile_Unknown(string file, string password) {
            var viewInfo = GetOrInitializeViewInfo_Unknown();
            var fv = viewInfo.ViewControl as UnknownFileViewer;
            var uFile = file;

            ShowPreview(viewInfo);

            viewInfo.ViewDocument = uFile;
            viewInfo.PreviewFile = file;

            fv.File = uFile;
        }

        /// <summary>
        /// Wraps the text in a minimal HTML page and writes it into the browser viewer; error texts
        /// are coloured tomato.
        /// </summary>
        private void PreviewTextOnly(string text, bool isErrorText) {
            var viewInfo = GetOrInitializeViewinfo_HTML();
            var wb = (viewInfo != null) ? viewInfo.ViewControl as WebBrowser : null;
            string viewDocument = "";
            string bodyStyle = "";
            string headContent = "";
            string bodyContent = "";
            string page = "";

            if (viewInfo != null) {
                try {
                    headContent = "";
                    bodyStyle = "";
                    if (isErrorText) bodyStyle = " style=\"color:" + ColorTranslator.ToHtml(Color.Tomato) + ";\"";
                    bodyContent = "<span" + bodyStyle + ">" + text + "</span>";
                    page = string.Format("<!DOCTYPE HTML><html><head>{0}</head><body>{1}</body></html>", headContent, bodyContent);

                    viewDocument = page;
                    ShowPreview(viewInfo);

                    viewInfo.ViewDocument = viewDocument;
                    // An empty PreviewFile marks that no file lies behind this preview.
                    viewInfo.PreviewFile = "";

                    // OpenNew(true) replaces the current page before the new markup is written.
                    wb.Document.OpenNew(true);
                    wb.Document.Write(page);
                }
                catch (Exception ex) { MessageBox.Show("Fehler beim Anzeigen eines Textes: " + ex.Message + "\r\n\r\nUrsprünglicher Text: " + text); }
            }
            else {
                MessageBox.Show("Anzeigekomponente (Html) konnte nicht initialisiert werden." + "\r\n\r\nUrsprünglicher Text: " + text);
            }
        }

        /// <summary>
        /// Shows the inline password panel over a hidden viewer; the view info in Tag is what
        /// cmdPWOK_Click resumes.
        /// </summary>
        private void ShowPasswordDialog(ViewInfo viewInfo, string password, bool secondChance) {
            pnlDocumentPassword.Visible = true;
            pnlDocumentPassword.Tag = viewInfo;
            pnlDocumentPassword.BringToFront();
            pnlDocumentPassword.Refresh();
            Refresh();

            if (viewInfo != null && viewInfo.ViewControl != null)
                viewInfo.ViewControl.Visible = false;

            // secondChance selects the message saying the supplied password was wrong.
            if (!secondChance) {
                lblMessage.Text = "Die Datei ist geschützt. Geben Sie ein Kennwort zum Öffnen des Dokuments ein.";
            }
            else {
                lblMessage.Text = "Das übergebene Kennwort für die geschützte Datei war falsch. Geben Sie ein Kennwort zum Öffnen des Dokuments ein.";
            }

            txtPassword.Text = password;
            txtPassword.Focus();
            // The prefilled password is selected, so typing replaces it.
            txtPassword.SelectAll();
        }


        /// <summary>
        /// Public entry to show a message in the preview area.
        /// </summary>
        public void ShowTextOnly(string text, bool isErrorText) {
            PreviewTextOnly(text, isErrorText);
        }

        /// <summary>
        /// Reads a property of a created viewer by name via reflection; returns defaultValue when
        /// the viewer does not exist yet or the name is empty.
        /// </summary>
        public object GetViewControlPropertyValue(ViewControlType type, string propertyName, object defaultValue) {
            object propertyValue = defaultValue;
            Control viewControl = GetViewControl(type);

            if (viewControl != null && !string.IsNullOrEmpty(propertyName)) {
                propertyValue = ReflectionHelper.GetPropertyValue(viewControl, propertyName);
            }

            return propertyValue;
        }

        /// <summary>
        /// Sets a property on a created viewer by name; does nothing when the viewer does not exist
        /// or the name is empty.
        /// </summary>
        public void SetViewControlPropertyValue(ViewControlType type, string propertyName, object value) {
            Control viewControl = GetViewControl(type);

            if (viewControl != null && !string.IsNullOrEmpty(propertyName)) {
                ReflectionHelper.SetPropertyValue(viewControl, propertyName, value);
            }
        }

        /// <summary>
        /// Calls a viewer method by name; returns null when the viewer does not exist or the name
        /// is empty.
        /// </summary>
        public object InvokeViewControlMethod(ViewControlType type, string methodName, params object[] parameters) {
            object returnValue = null;
            Control viewControl = GetViewControl(type);

            if (viewControl != null && !string.IsNullOrEmpty(methodName)) {
                returnValue = ReflectionHelper.InvokeMethod(viewControl, methodName, parameters);
            }

            return returnValue;
        }

        /// <summary>
        /// Downloads the response body of a URL as one string, sending a browser user-agent header.
        /// </summary>
        public static string GetSourceCode(string sURL)
        {
            // Create a new WebClient instance.
            WebClient myWebClient = new WebClient();

			myWebClient.Headers.Add("user-agent", "Mozilla/4.0 (compatible; MSIE 7.0; Windows NT 6.0;)");
            Stream readStream = myWebClient.OpenRead(sURL);
            // StreamReader uses its default encoding detection: UTF-8 unless a byte order mark
            // says otherwise.
            StreamReader sr = new StreamReader(readStream);

            string UrlSource = sr.ReadToEnd();

            // Close the stream, otherwise memory leak.
            readStream.Close();
            sr.Close();

            return UrlSource;
        }

        /// <summary>
        /// Used by the finalizer; exceptions from closing are discarded.
        /// </summary>
        private void CleanUp() {
            try {
                CloseCurrentPreview();
            }
            catch { }
        }

        /// <summary>
        /// Hides the password panel and PDF/A banner, saves the current viewer's settings, clears
        /// its content and hides it.
        /// </summary>
        public void CloseCurrentPreview() {
            pnlDocumentPassword.Visible = false;
            pnlDocumentPassword.Tag = null;
            pnlExtraInfo.Visible = false;

            // Returns early when nothing is shown or no document was loaded; in that case
            // _currentViewInfo is left as it is.
            if (_currentViewInfo == null || _currentViewInfo.ViewControl == null || _currentViewInfo.ViewDocument == null) return;

            try {
                switch (_currentViewInfo.ViewType) {
                    case ViewControlType.PDF:
                        // Settings are read back from each viewer before it is cleared, so values
                        // such as zoom carry over to the next preview of that type.
                        _settings.PDF = PreviewControlSettings_PDF.GetFromControl(GetViewControl(ViewControlType.PDF));
                        PDFTronViewCtrlHelper.CloseView(_currentViewInfo.ViewControl);
                        PDFTronHelper.ClosePDFDoc(_currentViewInfo.ViewDocument);
                        break;
                    case ViewControlType.RTF:
                        _settings.RTF = PreviewControlSettings_RTF.GetFromControl(GetViewControl(ViewControlType.RTF));
                        (_currentViewInfo.ViewControl as RichTextBox).Rtf = "";
                        break;
                    case ViewControlType.Image:
                        _settings.Image = PreviewControlSettings_Image.GetFromControl(GetViewControl(ViewControlType.Image));
                        (_currentViewInfo.ViewControl as PictureBoxEx).Image = null;
                        break;
                    case ViewControlType.HTML:
                        _settings.HTML = PreviewControlSettings_HTML.GetFromControl(GetViewControl(ViewControlType.HTML));
                        (_currentViewInfo.ViewControl as WebBrowser).Document.OpenNew(true);
                        (_currentViewInfo.ViewControl as WebBrowser).Document.Write("<!DOCTYPE HTML><html><body></body></html>");
                        break;
                }
            }
            catch { }

            if (_currentViewInfo != null && _currentViewInfo.ViewControl != null)
                _currentViewInfo.ViewControl.Visible = false;
            _currentViewInfo = null;
        }

        #region [ MiniFireEvent ]
        /// <summary>
        /// prapariert ein Event-Delegate so heraus, dass das Control immer im UI-Thread aufgerufen wird, als ob es ein normales Event ist
        /// </summary>
        /// <param name="eventDelegate">Delegat auf ein Event</param>
        /// <param name="eventParameter">Event Aufrufparameter</param>
        private object MiniFireEvent(Delegate eventDelegate, params object[] eventParameter) {
            // Holds the last listener's return value; null when there is no listener.
            object x = null;
            if (eventDelegate != null) {
                Delegate[] listener = eventDelegate.GetInvocationList();
                for (int i = 0; i < listener.Length; i++) {
                    System.ComponentModel.ISynchronizeInvoke synchronizer = listener[i].Target as System.ComponentModel.ISynchronizeInvoke;
                    Control c = listener[i].Target as Control;
                    // A control listener without a window handle cannot be marshalled to and is
                    // skipped.
                    if (c != null && !c.IsHandleCreated) {
                        continue;
                    }
                    if (synchronizer != null) {
                        // ISynchronizeInvoke targets, such as controls, run the handler on their
                        // own thread and block until it returns.
                        x = synchronizer.Invoke(listener[i], eventParameter);
                    }
                    else {
                        // Other listeners run directly on the calling thread.
                        x = listener[i].DynamicInvoke(eventParameter);
                    }
                }
            }
            return x;
        }
        #endregion

        /// <summary>
        /// Looks up the slot by the enum's integer value; an out-of-range value is caught and
        /// yields null.
        /// </summary>
        private ViewInfo GetViewInfo(ViewControlType type) {
            ViewInfo viewInfo = null;

            try { viewInfo = _viewInfos[(int)type]; }
            catch { }

            return viewInfo;
        }

        /// <summary>
        /// Closes the current preview, then hides every viewer created so far.
        /// </summary>
        private void HideAllPreviews() {
            CloseCurrentPreview();

            foreach (var info in _viewInfos) {
                if (info != null && info.ViewControl != null)
                    info.ViewControl.Visible = false;
            }
        }

        /// <summary>
        /// Makes the viewer visible and frontmost and copies its background colour and margin onto
        /// this control.
        /// </summary>
        private void ShowPreview(ViewInfo viewInfo) {
            if (viewInfo != null && viewInfo.ViewControl != null) {
                viewInfo.ViewControl.Visible = true;

                viewInfo.ViewControl.BringToFront();
                try {
                    BackColor = viewInfo.ViewControl.BackColor;
                    Padding = new Padding(viewInfo.SimulateMargin);
                }
                catch { }
            }

            // Set even when viewInfo is null, which leaves no current preview.
            _currentViewInfo = viewInfo;
        }

        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the password panel with lock icon, message, password box and OK button, and the
        /// PDF/A banner; both start hidden.
        /// </summary>
        private void InitializeComponent() {
            var appearanceImage = new Infragistics.Win.Appearance();
            var appearanceMessage = new Infragistics.Win.Appearance();
            var appearanceOK = new Infragistics.Win.Appearance();
            pnlDocumentPassword = new Panel();
            lblImage = new Infragistics.Win.Misc.UltraLabel();
            lblMessage = new Infragistics.Win.Misc.UltraLabel();
            cmdPWOK = new Infragistics.Win.Misc.UltraButton();
            txtPassword = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
            pnlExtraInfo = new Panel();
            lblText = new Label();
            pnlDocumentPassword.SuspendLayout();
            ((ISupportInitialize)txtPassword).BeginInit();
            pnlExtraInfo.SuspendLayout();
            SuspendLayout();

            pnlDocumentPassword.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            pnlDocumentPassword.BackColor = Color.White;
            pnlDocumentPassword.BorderStyle = BorderStyle.FixedSingle;
            pnlDocumentPassword.Controls.Add(lblImage);
            pnlDocumentPassword.Controls.Add(lblMessage);
            pnlDocumentPassword.Controls.Add(cmdPWOK);
            pnlDocumentPassword.Controls.Add(txtPassword);
            pnlDocumentPassword.Location = new Point(35, 30);
            pnlDocumentPassword.MinimumSize = new Size(200, 160);
            pnlDocumentPassword.Name = "pnlDocumentPassword";
            pnlDocumentPassword.Padding = new Padding(5);
            pnlDocumentPassword.Size = new Size(280, 214);
            pnlDocumentPassword.TabIndex = 0;
            pnlDocumentPassword.Visible = false;

            appearanceImage.Image = global::SELVOLIO.SA.Controls.Properties.Resources.o_lock_48x48;
            lblImage.Appearance = appearanceImage;
            lblImage.ImageSize = new Size(48, 48);
            lblImage.Location = new Point(8, 5);
            lblImage.Name = "lblImage";
            lblImage.Size = new Size(48, 87);
            lblImage.TabIndex = 7;

            lblMessage.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            appearanceMessage.FontData.BoldAsString = "True";
            appearanceMessage.TextHAlignAsString = "Center";
            appearanceMessage.TextTrimming = Infragistics.Win.TextTrimming.Word;
            appearanceMessage.TextVAlignAsString = "Middle";
            lblMessage.Appearance = appearanceMessage;
            lblMessage.Location = new Point(57, 4);
            lblMessage.Name = "lblMessage";
            lblMessage.Size = new Size(213, 114);
            lblMessage.TabIndex = 6;
            lblMessage.Text = "<Die Datei ist geschützt.\r\nGeben Sie ein Kennwort zum Öffnen des Dokuments ein.>";

            cmdPWOK.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            appearanceOK.Image = global::SELVOLIO.SA.Controls.Properties.Resources.o_check_green_32x32;
            appearanceOK.ImageHAlign = Infragistics.Win.HAlign.Center;
            appearanceOK.ImageVAlign = Infragistics.Win.VAlign.Middle;
            cmdPWOK.Appearance = appearanceOK;
            cmdPWOK.ImageSize = new Size(32, 32);
            cmdPWOK.Location = new Point(37, 153);
            cmdPWOK.Name = "cmdPWOK";
            cmdPWOK.Size = new Size(205, 32);
            cmdPWOK.TabIndex = 5;
            cmdPWOK.Click += new EventHandler(cmdPWOK_Click);

            txtPassword.AlwaysInEditMode = true;
            txtPassword.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtPassword.Location = new Point(37, 121);
            txtPassword.Name = "txtPassword";
            txtPassword.Size = new Size(205, 26);
            txtPassword.TabIndex = 4;
            txtPassword.UseAppStyling = false;

            pnlExtraInfo.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            pnlExtraInfo.BackColor = Color.Transparent;
            pnlExtraInfo.Controls.Add(lblText);
            pnlExtraInfo.Location = new Point(154, 3);
            pnlExtraInfo.Name = "pnlExtraInfo";
            pnlExtraInfo.Padding = new Padding(5);
            pnlExtraInfo.Size = new Size(193, 29);
            pnlExtraInfo.TabIndex = 1;
            pnlExtraInfo.Visible = false;

            lblText.AutoEllipsis = true;
            lblText.BackColor = Color.FromArgb(118, 167, 151);
            lblText.Dock = DockStyle.Fill;
            lblText.Font = new Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            lblText.Location = new Point(5, 5);
            lblText.Name = "lblText";
            lblText.Size = new Size(183, 19);
            lblText.TabIndex = 1;
            lblText.Text = "Kompatibel zum PDF/A-Standard";
            lblText.TextAlign = ContentAlignment.MiddleLeft;

            AutoScaleDimensions = new SizeF(96F, 96F);
            AutoScaleMode = AutoScaleMode.Dpi;
            Controls.Add(pnlExtraInfo);
            Controls.Add(pnlDocumentPassword);
            Font = new Font("Segoe UI", 9.75F, FontStyle.Regular, GraphicsUnit.Point, (byte)0);
            Name = "PreviewControl";
            Size = new Size(350, 300);
            PreviewKeyDown += new PreviewKeyDownEventHandler(PreviewControl_PreviewKeyDown);
            pnlDocumentPassword.ResumeLayout(false);
            pnlDocumentPassword.PerformLayout();
            ((ISupportInitialize)txtPassword).EndInit();
            pnlExtraInfo.ResumeLayout(false);
            ResumeLayout(false);
        }

        /// <summary>
        /// Serializable holder for the per-viewer settings that CloseCurrentPreview reads back and
        /// the viewers apply.
        /// </summary>
        [Serializable]
        public class PreviewControlSettings {
            PreviewControlSettings_HTML _settings_HTML = null;
            PreviewControlSettings_Image _settings_Image = null;
            PreviewControlSettings_PDF _settings_PDF = null;
            PreviewControlSettings_RTF _settings_RTF = null;

            /// <summary>
            /// The three obsolete flags are excluded from binary serialization here and from XML by
            /// XmlIgnore below.
            /// </summary>
            [NonSerialized] private bool _allowPreview_PDF = false;
            [NonSerialized] private bool _allowWebBrowserContextMenu = false;
            [NonSerialized] private bool _allowWebBrowserShortcuts = false;

            /// <summary>
            /// Each sub-setting starts with its own default instance.
            /// </summary>
            public PreviewControlSettings() {
                _settings_HTML = new PreviewControlSettings_HTML();
                _settings_Image = new PreviewControlSettings_Image();
                _settings_PDF = new PreviewControlSettings_PDF();
                _settings_RTF = new PreviewControlSettings_RTF();
            }

            #region [ Obsolete Items ]
            /// <summary>
            /// Obsolete with error set to true, so any code using these properties fails to
            /// compile; they remain visible to serializers and designers only as declared.
            /// </summary>
            [Browsable(true)]
            [Obsolete("Wird nicht mehr verwendet. PDF immer erlaubt", true)]
            [XmlIgnore] public bool AllowPreview_PDF { get { return _allowPreview_PDF; } set { _allowPreview_PDF = value; } }
            
            [Browsable(false)]
            [Obsolete("Wird nicht mehr verwendet. Stattdessen bitte gleichnamige Eigenschaft aus 'PreviewControlSettings.HTML' verwenden", true)]
            [XmlIgnore] public bool AllowWebBrowserContextMenu { get { return _allowWebBrowserContextMenu; } set { _allowWebBrowserContextMenu = value; } }

            [Browsable(false)]
            [Obsolete("Wird nicht mehr verwendet. Stattdessen bitte gleichnamige Eigenschaft aus 'PreviewControlSettings.HTML' verwenden", true)]
            [XmlIgnore] public bool AllowWebBrowserShortcuts { get { return _allowWebBrowserShortcuts; } set { _allowWebBrowserShortcuts = value; } }
            #endregion

            /// <summary>
            /// Each setter replaces null with a new default instance, so the four sub-settings are
            /// never null.
            /// </summary>
            public PreviewControlSettings_HTML HTML { get { return _settings_HTML; } set { _settings_HTML = value ?? new PreviewControlSettings_HTML(); } }
            public PreviewControlSettings_Image Image { get { return _settings_Image; } set { _settings_Image = value ?? new PreviewControlSettings_Image(); } }
            public PreviewControlSettings_PDF PDF { get { return _settings_PDF; } set { _settings_PDF = value ?? new PreviewControlSettings_PDF(); } }
            public PreviewControlSettings_RTF RTF { get { return _settings_RTF; } set { _settings_RTF = value ?? new PreviewControlSettings_RTF(); } }

            /// <summary>
            /// Builds settings from a live control by reading each viewer; for a null control the
            /// defaults are returned.
            /// </summary>
            public static PreviewControlSettings GetFromControl(PreviewControl previewControl) {
                var settings = new PreviewControlSettings();
                if (previewControl != null) {
                    settings.HTML = PreviewControlSettings_HTML.GetFromControl(previewControl.GetViewControl(ViewControlType.HTML));
                    settings.Image = PreviewControlSettings_Image.GetFromControl(previewControl.GetViewControl(ViewControlType.Image));
                    settings.PDF = PreviewControlSettings_PDF.GetFromControl(previewControl.GetViewControl(ViewControlType.PDF));
                    settings.RTF = PreviewControlSettings_RTF.GetFromControl(previewControl.GetViewControl(ViewControlType.RTF));
                }
                return settings;
            }
        }
    }
}
