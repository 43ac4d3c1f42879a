/*
 * Extends the WinForms TextBox with a fixed single border drawn in a settable colour, and with
 * IPObject export as plain text, HTML and RTF. RTF is built from the HTML, and ToClipboard puts
 * all three on the clipboard together. Multiline text with tabs is exported as a table, and any
 * other text as one paragraph. With NichtAutomatischSelektieren set, the first focus after new
 * text leaves the caret at the end. Each focus gain also starts a 100 ms timer that requests focus
 * once more. The font can follow the height, tab stops can follow measured column widths, and
 * Shift+F3 opens a diagnostic dialog.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace galvolin.ui
{
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPTextBox.bmp")]
    [Description("SELVOLIO NET TextBox")]
    public class XPTextBox : TextBox, IPObject
    {
        #region IPObject

        /// <summary>
        /// Title text: ToHTML writes it as an h2 heading above the table, and ToClipboard passes it
        /// along with the HTML fragment. A null or empty title writes no heading.
        /// </summary>
        private string m_title = "";
        [Category("galvolin.ui")]
        [DefaultValue("")]
        [Description("Gibt zurück und legt fest, welcher Text über der Tabelle als Titel ausgegeben werden soll.")]
        public string Title
        {
            get { return m_title; }
            set { m_title = value; }
        }

        [Category("galvolin.ui")]
        [DefaultValue(null)]
        [Description("Gibt zurück und legt fest, welcher Font für den Text über der Tabelle als Titel benutzt wird.")]
        public Font TitleFont
        {
            get { return m_title_font; }
            set { m_title_font = value; }
        }

        /// <summary>
        /// Null means there is no title font of its own. OnVisibleChanged also resets it to null
        /// when it equals the global default title font by value.
        /// </summary>
        private Font m_title_font;

        public void SetPrintDoc(PrintDocument printDocument)
        {
            
        }

        public void Print()
        {
            Print(false);
        }

        /// <summary>
        /// Holds the last flag passed to Print(bool) or SetSelectionOnly.
        /// </summary>
        public bool SelectionOnly;

        public void Print(bool bSelectionOnly)
        {
            SelectionOnly = bSelectionOnly;
        }

        public void BeginPrint(object sender, PrintEventArgs e)
        {
            
        }

        public void PrintPage(object sender, PrintPageEventArgs e)
        {
            
        }

        public int GetBottom()
        {
            return 1;
        }

        public SubArea GetSubArea()
        {
            return null;
        }

        public void SetDefaultFont(Font font)
        {
            Font = font;
        }

        public void SetSelectionOnly(bool bSelectionOnly)
        {
            SelectionOnly = bSelectionOnly;
        }

        public string ToText()
        {
            return ToText(false);
        }

        /// <summary>
        /// With the flag set, only the current selection is returned, which is an empty string when
        /// nothing is selected.
        /// </summary>
        public string ToText(bool bSelectionOnly)
        {
            if (bSelectionOnly)
                return SelectedText;
            return Text;
        }

        public string ToHTML()
        {
            return ToHTML(false);
        }

        public string ToHTML(bool bSelectionOnly)
        {
            // Multiline text containing a tab is treated as a grid and written as a table. Any
            // other text, including single-line text with tabs, becomes one paragraph.
            if (Multiline && Text.IndexOf('\t') > -1)
            {
                var sb = new StringBuilder("");
                if (!String.IsNullOrEmpty(m_title))
                {
                    sb.Append("<h2>" + m_title + "</h2>");
                }

                sb.Append("<table border=\"0\">\n");
                // Carriage returns become spaces before the split on line feeds, so a CRLF line
                // keeps a trailing space. For example, "a\tb\r\nc" gives rows "a\tb " and "c", so
                // the cells are "a", "b " and "c".
                var lines = Text.Replace('\r', ' ').Split('\n');
                foreach (var line in lines)
                {
                    sb.Append("\t<tr>\n");
                    var columns = line.Split('\t');
                    foreach (var column in columns)
                    {
                        sb.Append("\t\t<td>");
                        // An empty cell, such as the one between two adjacent tabs, is written
                        // with a single space instead of escaped text.
                        if (column.Length > 0)
                            sb.Append(staticFuncs.StringToHTML(column));
                        else
                            sb.Append(" ");
                        sb.Append("</td>\n");
                    }
                    sb.Append("\t</tr>\n");
                }
                sb.Append("</table>\n");
                return sb.ToString();
            }
            else
            {
                // The whole text is escaped by staticFuncs.StringToHTML and wrapped in one
                // paragraph element.
                return "<p>" + staticFuncs.StringToHTML(Text) + "</p>";
            }
        }

        public string ToRtf()
        {
            return ToRtf(false);
        }

        /// <summary>
        /// RTF is derived from the HTML output through XPRtf, not from the text directly, so it
        /// carries the same table or paragraph structure.
        /// </summary>
        public string ToRtf(bool bSelectionOnly)
        {
            var xrtf = new XPRtf();
            xrtf.AddHTML(ToHTML(bSelectionOnly));
            return xrtf.Rtf;
        }

        public void ToClipboard()
        {
            ToClipboard(false);
        }

        /// <summary>
        /// One DataObject carries plain text, HTML and RTF, so the pasting application can pick a
        /// format it supports. The HTML is first wrapped by
        /// staticFuncs.HTMLFragmentPrepareForClipboard together with the title.
        /// </summary>
        public void ToClipboard(bool bSelectionOnly)
        {
            var doData = new DataObject();
            doData.SetData(DataFormats.Text, ToText(bSelectionOnly));
            doData.SetData(DataFormats.Html, staticFuncs.HTMLFragmentPrepareForClipboard(m_title, ToHTML(bSelectionOnly)));
            doData.SetData(DataFormats.Rtf, ToRtf(bSelectionOnly));
            // Passing true keeps the data on the clipboard after the application exits.
            Clipboard.SetDataObject(doData, true);
        }

        #endregion IPObject

        /// <summary>
        /// The border defaults to FixedSingle, matching the DefaultValue on BorderStyle. Each
        /// instance gets its own DefaultContexMenuStrip bound to this box.
        /// </summary>
        public XPTextBox()
        {
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            InitializeComponent();
            BorderStyle = BorderStyle.FixedSingle;
            ContextMenuStrip = new DefaultContexMenuStrip(this);
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // A title font equal in value to UIGlobalVars.DefaultTitleFont is stored as null
            // again, matching the DefaultValue(null) declared on TitleFont.
            if (TitleFont != null && TitleFont.ValueEquals(UIGlobalVars.DefaultTitleFont))
            {
                TitleFont = null;
            }
        }

        protected override void WndProc(ref Message m)
        {
            // The base handler runs first. The message result is then replaced by what
            // staticFuncs.DrawBorderFixedSingle returns for the current border style and colour.
            base.WndProc(ref m);
            m.Result = staticFuncs.DrawBorderFixedSingle(m, this, BorderStyle, _borderColor);
        }

        /// <summary>
        /// Border colour handed to the border drawing in WndProc.
        /// </summary>
        private Color _borderColor = UIGlobalVars.DefaultBorderColor;

        [Category("galvolin.ui")]
        [DefaultValue(BorderStyle.FixedSingle)]
        [Description("Gibt zurück und legt fest, den Stil des Rahmens")]
        public new BorderStyle BorderStyle
        {
            get { return base.BorderStyle; }
            set { base.BorderStyle = value; }
        }

        [Category("galvolin.ui")]
        [DefaultValue(typeof(Color), "0x494949")]
        [Description("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
        public Color BorderColor
        {
            get { return _borderColor; }
            set
            {
                // Refresh runs only on an actual change, so assigning the same colour again causes
                // no repaint.
                if (_borderColor != value)
                {
                    _borderColor = value;
                    Refresh();
                }
            }
        }

        /// <summary>
        /// When true, the first focus after Text is set moves the caret to the end with nothing
        /// selected (see OnGotFocus).
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Description("Schaltet bei Enterfocus die autom. Selection ab")]
        public bool NichtAutomatischSelektieren
        {
            get { return _bNichtAutomatischSelektieren; }
            set { _bNichtAutomatischSelektieren = value; }
        }

        private Timer _timerSelAll;
        private bool _bNichtAutomatischSelektieren;


        private void OnTimerSelAll(object sender, EventArgs e)
        {
            _timerSelAll.Enabled = false;
            _timerSelAll.Dispose();
            _timerSelAll = null;
            SelectAll();
        }

        /// <summary>
        /// False until the caret-to-end step has run once for the current text; the Text setter
        /// clears it again.
        /// </summary>
        private bool selectionSet;
        /// <summary>
        /// Created on the first focus. It is started after each focus gain with a 100 ms interval
        /// and stopped on focus loss.
        /// </summary>
        private Timer focusTimer;

        protected override void OnGotFocus(EventArgs e)
        {
            if (focusTimer == null)
            {
                focusTimer = new Timer();
                focusTimer.Tick += new System.EventHandler(FocusTimer_Tick);
                focusTimer.Interval = 100;
                focusTimer.Enabled = false;
            }

            bool deselectCaret = false;
            
            if (_bNichtAutomatischSelektieren)
            {
                if (!selectionSet)
                {
                    selectionSet = true;
                    // The step applies only when nothing is selected and no mouse button is down,
                    // so a mouse-placed caret or an existing selection is left as it is.
                    if (SelectionLength == 0 && MouseButtons == MouseButtons.None)
                        deselectCaret = true;
                }
            }

            base.OnGotFocus(e);

            if (deselectCaret)
            {
                // Setting SelectionStart to Text.Length puts the caret after the last character,
                // and DeselectAll makes the selection length zero.
                SelectionStart = Text.Length;
                DeselectAll();
            }

            focusTimer.Start();
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            if (focusTimer != null)
            {
                focusTimer.Stop();
            }
        }

        /// <summary>
        /// A single tick: the timer stops itself, then asks for focus again. If focus was lost in
        /// the meantime, OnLostFocus has already stopped the timer.
        /// </summary>
        void FocusTimer_Tick(object sender, EventArgs e)
        {
            if (focusTimer != null)
            {
                focusTimer.Stop();
                Focus();
            }
        }

        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;
                // New text set through this property re-arms the caret-to-end step in OnGotFocus.
                selectionSet = false;
            }
        }

        /// <summary>
        /// Sets the edit control's tab stops from the widest text in each tab-separated column. It
        /// acts only on multiline text containing a tab, and only when UIGlobalVars.iIsInit is
        /// true.
        /// </summary>
        public void CalculateTabTextWidth()
        {
            if (Multiline && Text.IndexOf('\t') > -1)
            {
                using (var graphics = CreateGraphics())
                {
                    if (UIGlobalVars.iIsInit)
                    {
                        var lines = Lines;
                        // Slot i+1 holds the widest measured pixel width of column i, and slot 0
                        // stays zero; the array has ten slots.
                        var max = new int[10];
                        foreach (var line in lines)
                        {
                            var cols = line.Split('\t');
                            for (var i = 0; i < cols.Count(); i++)
                            {
                                var w1 = (int)graphics.MeasureString(cols[i], Font).Width;
                                if (w1 > max[i + 1])
                                    max[i + 1] = w1;
                            }
                        }
                        // Columns are counted as those slots from 1 to 9 whose widest entry
                        // measured above zero.
                        var colCount = 0;
                        for (var i = 1; i < 10; i++)
                        {
                            if (max[i] > 0)
                                colCount++;
                        }
                        var tot = 0;
                        // Running totals over slots 0 to colCount-1 become the stops. For column
                        // widths 40 and 60, max starts as 0, 40, 60 and colCount is 2, giving
                        // stops 0 and 40 with tot 40.
                        for (var i = 0; i < colCount; i++)
                        {
                            tot += max[i];
                            max[i] = tot;
                        }
                        // When the running total exceeds the box width, a horizontal scroll bar is
                        // switched on; this method never switches it off.
                        if (tot > Width)
                            ScrollBars = ScrollBars.Horizontal;
                        // EM_SETTABSTOPS receives the number of stops and the array of running
                        // totals.
                        Win32API.SendMessage(Handle, MSG.EM_SETTABSTOPS, colCount, max);
                    }
                }
            }
        }

        private bool _font_auto_size;

        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Description("False ist Standard. Bei True wird die Schriftgröße an die Höhe angepasst. ACHTUNG: Die Schriftgröße ist in Pixeln anzugeben.")]
        public bool AutoSizeFont
        {
            get { return _font_auto_size; }
            set
            {
                _font_auto_size = value;
                // TextBox AutoSize makes the height follow the font, which would work against
                // OnResize deriving the font from the height, so AutoSize is turned off.
                if (value && AutoSize)
                    AutoSize = false;
            }
        }

        /// <summary>
        /// Re-entry guard, because assigning Font inside OnResize can resize the box and raise
        /// OnResize again.
        /// </summary>
        private bool i_am_here;

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (_font_auto_size && !i_am_here)
            {
                i_am_here = true;
                // The pixel size is Height / 1.1 - 6, keeping the font name and style. For
                // example, a height of 28 gives about 25.45 - 6 = 19.45 px.
                Font = staticFuncs.NewFont(Font.Name, (float)(Height / 1.1 - 6), Font.Style, GraphicsUnit.Pixel);
                i_am_here = false;
            }   
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                // Shift+F3 gathers diagnostic data: the pool path, the assembly location and
                // product version, and the control name. It also adds the container control's type
                // (or this control's own type when there is none) and up to three ancestor types.
                if (e.Shift && e.KeyCode == Keys.F3)
                {
                    IContainerControl cc = GetContainerControl();
                    string subInfo;
                    var s1 = "Poolpath=" + RA.PoolPath;
                    s1 += "\r\nAssembly=" + UIGlobalVars.mAssembly.Location;
                    s1 += "\r\nVersion=" + FileVersionInfo.GetVersionInfo(UIGlobalVars.mAssembly.Location).ProductVersion;
                    
                    if (cc != null)
                        subInfo = cc.GetType().FullName;
                    else
                        subInfo = GetType().FullName;

                    s1 += "\r\nName=" + Name + "\r\nTyp=" + subInfo;

                    if (Parent != null)
                    {
                        s1 += "\r\nParent: " + Parent.GetType().FullName;
                        if (Parent.Parent != null)
                        {
                            s1 += "\r\nParent2: " + Parent.Parent.GetType().FullName;
                            if (Parent.Parent.Parent != null)
                                s1 += "\r\nParent3: " + Parent.Parent.Parent.GetType().FullName;
                        }
                    }

                    // The dialog caption is ".Net " followed by the same type name shown as Typ.
                    XPInfo.ShowDialog(s1, ".Net " + subInfo, XPInfoDialogIconEnum.Information, false, "");
                }
                // Every key, Shift+F3 included, still goes to the base handler afterwards.
                base.OnKeyDown(e);
            }
            catch (Exception ex)
            {
                // Exceptions from the diagnostic code or the base key handling are logged here and
                // not rethrown.
                Logger.AppendEx(ex);
            }
        }

        private System.ComponentModel.IContainer components;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
        #endregion
    }
}
