/*
 * Holds the layout and content of one report element and converts it to XML or HTML. The Type and
 * VarType setters derive which dimension is locked (FixedWidth/FixedHeight). The Bottom and Right
 * setters use those flags to decide between moving the element and resizing it. Text changes are
 * mirrored into an attached edit control. ToHTML positions each element absolutely in millimetres
 * through htmlStyle and picks its markup by Type.
 */
namespace galvolin.ui.wdm
{
    using System;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;
    using talrevik.central.global.definitions;

    internal class RepElemenetBaseData
    {
        #region public

        public RepElemenetBaseData()
        {
        }

        /// <summary>
        /// Shallow copy: Font, Tag and edCtrl references are shared with the source. _text is
        /// assigned directly, so the Text setter does not run and no edit control is written during
        /// construction.
        /// </summary>
        public RepElemenetBaseData(RepElemenetBaseData elemData)
        {
            this._type = elemData._type;
            this._varType = elemData._varType;
            this.FixedWidth = elemData.FixedWidth;
            this.FixedHeight = elemData.FixedHeight;
            this.Top = elemData.Top;
            this.Left = elemData.Left;
            this.Width = elemData.Width;
            this.Height = elemData.Height;
            this._text = elemData.Text;
            this.Angle = elemData.Angle;
            this.Font = elemData.Font;
            this.Caps = elemData.Caps;
            this.ZLNA = elemData.ZLNA;
            this.ZLNH = elemData.ZLNH;
            this.LwCh = elemData.LwCh;
            this.LineH = elemData.LineH;
            this.DfFlg = elemData.DfFlg;
            this.Alignment = elemData.Alignment;
            this.BottomLineWidth = elemData.BottomLineWidth;
            this.Specials = elemData.Specials;
            this.Format = elemData.Format;
            this.Tag = elemData.Tag;
            this.iDummy = elemData.iDummy;
            this.sDummy = elemData.sDummy;
            this.VarName = elemData.VarName;
            this.edCtrl = elemData.edCtrl;
            this.m_enabled = elemData.m_enabled;
        }

        /// <summary>
        /// Setting Type re-derives both lock flags. Text, None, LineHoriz and CheckBox keep their
        /// height; LineVert and CheckBox keep their width; every other type is resizable both ways.
        /// </summary>
        public virtual enumType Type
        {
            get { return _type; }
            set
            {
                _type = value;
                FixedHeight = (_type == enumType.Text) || _type == enumType.None || (_type == enumType.LineHoriz) || (_type == enumType.CheckBox);
                FixedWidth = (_type == enumType.LineVert) || (_type == enumType.CheckBox);
            }
        }
        /// <summary>
        /// Setting VarType overwrites the same flags: CheckBox locks both and every other value
        /// unlocks both, so whichever of Type or VarType is set last decides.
        /// </summary>
        public virtual enumVarType VarType
        {
            get { return _varType; }
            set
            {
                _varType = value;
                FixedHeight = (_varType == enumVarType.CheckBox);
                FixedWidth = (_varType == enumVarType.CheckBox);
            }
        }
        /// <summary>
        /// Defaults to true, so a freshly constructed element is locked in both directions until
        /// Type or VarType is assigned.
        /// </summary>
        public bool FixedWidth = true;
        public bool FixedHeight = true;
        public string VarName = "";
        public float Top;
        public float Left;
        public float Width;
        public float Height;
        /// <summary>
        /// Only a real change is written to edCtrl, so assigning the current value never touches
        /// the control.
        /// </summary>
        public virtual string Text
        {
            get { return _text; }
            set 
            { 
                if(_text!= value)
                {
                    _text = value;
                    if (edCtrl != null)
                    {
                        edCtrl.Text = value;
                    }
                }
            }
        }
        /// <summary>
        /// Each new element gets its own 9-point Arial; the copy constructor replaces it with the
        /// source's font object.
        /// </summary>
        public Font Font = new Font("arial", 9.0f);

        public float Angle;
        public bool Caps;
        public int ZLNA;
        public int ZLNH;
        public int LwCh;
        public int LineH;
        public int DfFlg;
        public int Alignment;
        public int BottomLineWidth;
        /// <summary>
        /// Optional edit control bound to this element; when it is set, Text changes are forwarded
        /// to it.
        /// </summary>
        public Control edCtrl;
        public virtual bool Enabled
        {
            get { return m_enabled; }
            set 
            {
                if (m_enabled != value)
                {
                    m_enabled = value;
                }
            }
        }
        /// <summary>
        /// Example: with Top 10 and Height 5, setting Bottom to 20 moves Top to 15 when the height
        /// is fixed, and otherwise stretches Height to 10.
        /// </summary>
        public float Bottom
        {
            get { return Top + Height; }
            set { if (FixedHeight) Top = value - Height; else Height = value - Top; }
        }
        /// <summary>
        /// Same rule horizontally: a fixed width moves Left, a free width changes Width.
        /// </summary>
        public float Right
        {
            get { return Left + Width; }
            set { if (FixedWidth) Left = value - Width; else Width = value - Left; }
        }
        /// <summary>
        /// Dash-separated colour codes, decoded by draw_background in RepElemenetBaseClass.
        /// </summary>
        public string Specials;
       
        public string Format;
        public object Tag;
        public int iDummy;
        public string sDummy;
        /// <summary>
        /// Builds an &lt;element&gt; block with one tab-indented child per property through
        /// XmlElement; numbers are written with the current culture's ToString.
        /// </summary>
        public string ToXml()
        {
            StringBuilder ret = new StringBuilder("<element>");
            ret.Append(XmlElement("typ", Type.ToString()));
            ret.Append(XmlElement("left", Left.ToString()));
            ret.Append(XmlElement("top", Top.ToString()));
            ret.Append(XmlElement("width", Width.ToString()));
            ret.Append(XmlElement("height", Height.ToString()));
            ret.Append(XmlElement("zlna", ZLNA.ToString()));
            ret.Append(XmlElement("zlnh", ZLNH.ToString()));
            ret.Append(XmlElement("angle", Angle.ToString()));
            ret.Append(XmlElement("alignment", Alignment.ToString()));
            ret.Append(XmlElement("dfflg", DfFlg.ToString()));
            ret.Append(XmlElement("varName", VarName));
            ret.Append(XmlElement("text", this.Text));
            ret.Append(XmlElement("specials", Specials));
            ret.Append(XmlElement("font-name", Font.Name));
            ret.Append(XmlElement("font-size", Font.Size.ToString()));
            ret.Append(@"</element>");
            return ret.ToString();
        }

        /// <summary>
        /// Converts layout units at ten per millimetre, rounded to two decimals: 125 becomes
        /// "12.5mm". A comma decimal separator is replaced so the CSS value always uses a dot.
        /// </summary>
        private string hmmTomm(float value)
        {
            return (System.Math.Round(value / 10f, 2)).ToString().Replace(",", ".") + "mm";
        }
        /// <summary>
        /// Font sizes use eleven units per millimetre: 9 gives 9/11 = 0.818, which rounds to
        /// "0.82mm".
        /// </summary>
        private string emTomm(float value)
        {
            return (System.Math.Round(value / 11f, 2)).ToString().Replace(",", ".") + "mm";
        }
        /// <summary>
        /// Only Right and Center produce a text-align rule; any other value leaves the default
        /// alignment.
        /// </summary>
        private string getAlign(int align)
        {
            switch (align)
            {
                case (int)alignment.Right:
                    return @" text-align:right;";
                case (int)alignment.Center:
                    return @" text-align:center;";
            }
            return "";
        }
        /// <summary>
        /// Builds a complete style attribute from position, size and font. With set_position false
        /// the absolute placement is omitted, so a nested element sits inside its positioned
        /// parent. Width gets 5 extra units before conversion, so Width 100 becomes 10.5mm.
        /// customStyle is appended last, just before the closing quote.
        /// </summary>
        private string htmlStyle(string customStyle, bool set_position = true)
        {
            StringBuilder ret = new StringBuilder("style=\"");
            if (set_position)
            {
                ret.Append(@" position:absolute;");
                ret.Append(" left:" + hmmTomm(this.Left) + ";");
                ret.Append(" top:" + hmmTomm(this.Top) + ";");
            }
            ret.Append(" width:" + hmmTomm(this.Width + 5) + ";");
            ret.Append(" height:" + hmmTomm(this.Height) + ";");
            ret.Append(getAlign(this.Alignment));
            ret.Append(" font-family:" + this.Font.Name + ";");
            ret.Append(" font-size:" + emTomm(this.Font.Size) + ";");
            if (this.Font.Italic)
            {
                ret.Append(@" font-style:italic;");
            }
            if (this.Font.Bold)
            {
                ret.Append(@" font-weight:bold;");
            }
            if (this.Font.Underline)
            {
                ret.Append(@" text-decoration:underline;");
            }
            ret.Append(customStyle);
            ret.Append(@"""");
            return ret.ToString();
        }
        /// <summary>
        /// Maps a thickness string to a CSS width. 0 to 2 give 1px and 3 or 4 give 2px. Other
        /// integers are returned as bare digits without a unit, and non-numeric text gives 0px.
        /// </summary>
        private string borderWidth(string width)
        {
            if(int.TryParse(width, out int result))
            {
                switch(result)
                {
                    case 0:
                    case 1:
                    case 2: return "1px";
                    case 3:
                    case 4: return "2px";
                    default: return result.ToString();
                }
            }
            return "0px";
        }
        /// <summary>
        /// For Rectangle and the two line types, Text holds the border thickness rather than
        /// visible content. Text elements become a div with line breaks turned into &lt;br /&gt;.
        /// Every other type is treated as a variable field labelled with VarName.
        /// </summary>
        public string ToHTML()
        {
            string ret;
            switch (this.Type)
            {
                case enumType.Rectangle:
                    ret = "<div " + this.htmlStyle("padding: 0; border:solid " + this.borderWidth(this.Text)+" black;", set_position: true) + ">\n";
                    ret += "</div>\n";
                    break;
                case enumType.LineHoriz:
                    ret = "<div " + this.htmlStyle("border-top:solid " + this.borderWidth(this.Text) + " black;", set_position: true) + ">\n";
                    ret += "\t&nbsp;";
                    ret += "</div>\n";
                    break;
                case enumType.LineVert:
                    ret = "<div " + this.htmlStyle("border-left:solid " + this.borderWidth(this.Text) + " black;", set_position: true) + ">\n";
                    ret += "\t&nbsp;";
                    ret += "</div>\n";
                    break;
                case enumType.Text:
                    ret = "<div " + this.htmlStyle("padding: 3 3 3 3;", set_position: true) + ">\n";
                    ret+= "\t"+talrevik.central.global.definitions.staticFuncs.StringToHTML(this.Text).Replace("\r", "").Replace("\n", "<br />") + "\n";
                    ret += "</div>\n";
                    break;
                default:
                    // Disabled fields render as blue static text; enabled ones become a text input
                    // whose id is VarName and whose value is the HTML-converted Text.
                    if (!Enabled)
                    {
                        ret = "<div " + this.htmlStyle("color: blue; padding: 1 0 0 1;", set_position: true) + "> <!-- element " + this.VarName + " -->\n";
                        ret += "\t"+talrevik.central.global.definitions.staticFuncs.StringToHTML(this.Text).Replace("\r", "").Replace("\n", "<br />") + "\n";
                        ret += "</div>\n";
                    }
                    else
                    {
                        ret = "<div " + this.htmlStyle("padding: 1 0 0 1;", set_position: true) + "> <!-- element " + this.VarName + " -->\n";
                        // The input's style is built without position so it lies inside its
                        // already positioned div.
                        ret += "<input type=\"text\" id=\"" + this.VarName + "\" " + this.htmlStyle("", set_position: false);
                        ret += " value=\"" + talrevik.central.global.definitions.staticFuncs.StringToHTML(this.Text).Replace("\r", "").Replace("\n", "<br />") + "\">\n";
                        ret += "</input>\n";
                        ret += "</div>\n";
                    }
                    break;
            }
            return ret;
        }

        /// <summary>
        /// Emits one tab-indented tag pair followed by a newline, with value inserted unchanged.
        /// </summary>
        private string XmlElement(string name, string value)
        {
            return "\t<" + name + ">" + value + "</" + name + ">\n";
        }
        #endregion
        #region protected
        protected enumType _type;
        protected enumVarType _varType;
        protected bool m_enabled;
        /// <summary>
        /// Starts empty, so Text on a new element is an empty string; the copy constructor takes
        /// the source's value as it is.
        /// </summary>
        private string _text="";
        protected float m_adapted_angle;
        #endregion
    }
}
