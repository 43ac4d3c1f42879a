/*
 * Provides a button that shows its caption either as plain text or as parsed formatted text, with
 * a chosen border style and set of bordered sides. The control acts as its own creation filter and
 * draw filter. Each time child elements are built, AfterCreateChildElements finds the plain
 * image-and-text element, builds a formatted-text twin beside it with the same layout, and hides
 * whichever one IsFormatted does not pick. Property setters store the value and dirty the element
 * tree, so the filter pass and the border drawing run again with it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design; //ControlDesigner
using System.ComponentModel;
using System.ComponentModel.Design; //ComponentDesigner
using System.Drawing.Design; //UITypeEditor
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.FormattedLinkLabel;
using SELVOLIO.SA.Core.UI.UIElements;  
using SELVOLIO.SA.Core.UI.UITypeEditors;

namespace SELVOLIO.SA.Core.UI
{
    internal class UltraFormattedButton : UltraButton, IUIElementCreationFilter, IUIElementDrawFilter
    {
        #region Member Variables
        /// <summary>
        /// Chooses which of the two text elements stays visible, and is read only while child
        /// elements are being created.
        /// </summary>
        bool _isFormatted = false;
        ParsedFormattedTextValue _parsedFormattedTextValue = null;
        /// <summary>
        /// Both element references are null until the first creation pass and are replaced on every
        /// later pass.
        /// </summary>
        ImageAndTextUIElementEx _imageAndTextUIElement = null;
        ImageAndFormattedTextUIElementEx2 _imageAndFormattedTextUIElement = null;
        TextPlacement _textPlacement = default(TextPlacement);
        Border3DSide _borderSide = Border3DSide.All;
        UIElementBorderStyle _borderStyle = UIElementBorderStyle.Solid;
        #endregion Member Variables

        #region Constructors
        public UltraFormattedButton() : base()
        {
            // This gives the first creation pass a parsed value to hand over even if Value was
            // never set.
            _parsedFormattedTextValue = new ParsedFormattedTextValue("");
            // Registering the control as its own filters is what routes element creation and
            // drawing through the interface methods below.
            this.CreationFilter = this;
            this.DrawFilter = this;
        }
        #endregion Constructors

        #region KEEPING
        [DefaultValue(Border3DSide.All)]
        [Editor(typeof(FlagEnumUIEditor), typeof(UITypeEditor))]
        public Border3DSide BorderSide
        {
            get { return _borderSide; }
            set
            {
                _borderSide = value;
                // Dirtying the child elements makes the button lay itself out and draw again, so
                // the draw filter picks up the new sides.
                this.ControlUIElement.DirtyChildElements(true); 
            }
        }

        [DefaultValue(UIElementBorderStyle.Solid)]
        public UIElementBorderStyle BorderStyle
        {
            get { return _borderStyle; }
            set
            {
                _borderStyle = value;
                this.ControlUIElement.DirtyChildElements(true);
            }
        }

        [DefaultValue(false)]
        public bool IsFormatted
        {
            get { return _isFormatted; }
            set
            {
                _isFormatted = value; // true/false
                this.ControlUIElement.DirtyChildElements(true);
            }
        }

        [DefaultValue(default(TextPlacement))]
        public TextPlacement TextPlacement
        {
            get{return _textPlacement;}
            set
            {
                // Work is skipped when the value is unchanged. If the plain element already
                // exists, it gets the new placement at once. Before the first creation pass, the
                // value is applied in AfterCreateChildElements instead.
                if (_textPlacement != value)
                {
                    _textPlacement = value;
                    if (_imageAndTextUIElement != null)
                    {
                        _imageAndTextUIElement.UseTextPlacement = true;
                        _imageAndTextUIElement.TextPlacement = value;
                        _imageAndTextUIElement.DirtyChildElements(true);
                    }
                    this.ControlUIElement.DirtyChildElements(true);
                }
            }//set
        }
        #endregion KEEPING

        [Bindable(true), Localizable(true), TypeConverter(typeof(StringConverter))]
        [Editor("Infragistics.Win.FormattedLinkLabel.Design.FormattedTextUITypeEditor, " +
                "Infragistics4.Win.v14.1.Design, Version=14.1.20141.2019" +
                ", Culture=neutral, PublicKeyToken=7dd5c3163f2cd0cb",
                typeof(System.Drawing.Design.UITypeEditor))]
        public Object Value
        {
            get { return _parsedFormattedTextValue; }
            set
            {
                Exception exc = null;
                // The incoming object is parsed as formatted text rather than stored as is, and
                // the parsed result is what the getter returns.
                _parsedFormattedTextValue = ParsedFormattedTextValue.Parse(value, ParsedFormattedTextValue.ValueType.FormattedText, out exc);
                // The formatted element exists only after a creation pass, and when it does it
                // gets the new value right away.
                if (_imageAndFormattedTextUIElement != null)
                {
                    _imageAndFormattedTextUIElement.Value = _parsedFormattedTextValue;
                    _imageAndFormattedTextUIElement.DirtyChildElements(true);
                }
                this.ControlUIElement.DirtyChildElements(true);
            }
        }

        #region IUIElementCreationFilter Members
        /// <summary>
        /// Called after UIElements have been created.
        /// </summary>
        /// <param name="parent">The default parent that was created.</param>
        void IUIElementCreationFilter.AfterCreateChildElements(UIElement parent)
        {
            // The filter sees every parent element of the button, and only the plain
            // image-and-text element triggers the swap.
            if (parent is ImageAndTextUIElementEx)
            {
                _imageAndTextUIElement = parent as ImageAndTextUIElementEx;
                _imageAndTextUIElement.TextPlacement = _textPlacement;
                _imageAndTextUIElement.UseTextPlacement = true;
                // The element is created under the plain element's own parent, so the two become
                // siblings in the same area.
                _imageAndFormattedTextUIElement = new ImageAndFormattedTextUIElementEx2(parent.Parent);
                // Copying image, alignment, padding, wrapping and the rectangle makes the
                // formatted element lay out exactly where the plain one would.
                _imageAndFormattedTextUIElement.DrawsBackColor = _imageAndTextUIElement.DrawsBackColor;
                _imageAndFormattedTextUIElement.DrawsImageBackground = _imageAndTextUIElement.DrawsImageBackground;
                _imageAndFormattedTextUIElement.Image = _imageAndTextUIElement.Image;
                _imageAndFormattedTextUIElement.ImageHAlign = _imageAndTextUIElement.ImageHAlign;
                _imageAndFormattedTextUIElement.ImagePadding = _imageAndTextUIElement.ImagePadding;
                _imageAndFormattedTextUIElement.ImageVAlign = _imageAndTextUIElement.ImageVAlign;
                _imageAndFormattedTextUIElement.Padding = _imageAndTextUIElement.Padding;
                _imageAndFormattedTextUIElement.Rect = _imageAndTextUIElement.Rect;
                _imageAndFormattedTextUIElement.ReserveShadowSpace = _imageAndTextUIElement.ReserveShadowSpace;
                _imageAndFormattedTextUIElement.ScaledImageSize = _imageAndTextUIElement.ScaledImageSize;
                _imageAndFormattedTextUIElement.ScaleImage = _imageAndTextUIElement.ScaleImage;
                _imageAndFormattedTextUIElement.ShadowImage = _imageAndTextUIElement.ShadowImage;
                _imageAndFormattedTextUIElement.TextHAlign = _imageAndTextUIElement.TextHAlign;
                _imageAndFormattedTextUIElement.TextPadding = _imageAndTextUIElement.TextPadding;
                _imageAndFormattedTextUIElement.TextPlacement = _imageAndTextUIElement.TextPlacement;
                _imageAndFormattedTextUIElement.TextVAlign = _imageAndTextUIElement.TextVAlign;
                _imageAndFormattedTextUIElement.ToolTipItem = _imageAndTextUIElement.ToolTipItem;
                _imageAndFormattedTextUIElement.UseTextPlacement = _imageAndTextUIElement.UseTextPlacement;
                _imageAndFormattedTextUIElement.Value = _parsedFormattedTextValue;
                _imageAndFormattedTextUIElement.WrapText = _imageAndTextUIElement.WrapText;
                // The unused element is collapsed to an empty rectangle and disabled, so only one
                // caption paints. For example, with IsFormatted true the plain element's Rect
                // becomes 0,0,0,0 and only the formatted text shows.
                if (_isFormatted)
                {
                    _imageAndTextUIElement.Rect = new Rectangle(0, 0, 0, 0);
                    _imageAndTextUIElement.Enabled = false;
                    _imageAndFormattedTextUIElement.Enabled = true;
                }
                else
                {
                    _imageAndFormattedTextUIElement.Rect = new Rectangle(0, 0, 0, 0);
                    _imageAndFormattedTextUIElement.Enabled = false;
                    _imageAndTextUIElement.Enabled = true;
                }
                _imageAndTextUIElement.Parent.ChildElements.Add(_imageAndFormattedTextUIElement);
            }
        }//AfterCreateChildElements

        /// <summary>
        /// Called before UIElements have been created.
        /// </summary>
        /// <param name="parent">The default parent that will be created.</param>
        /// <returns>True if the default elements should not be created.</returns>
        bool IUIElementCreationFilter.BeforeCreateChildElements(UIElement parent)
        {
            // Returning false keeps the default elements, which AfterCreateChildElements needs in
            // order to find the plain text element.
            return false;
        }
        #endregion IUIElementCreationFilter Members

        #region IUIElementDrawFilter Members
        public bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams)
        {
            // Borders are drawn after the button element's own drawing, using the style and sides
            // set on this control. Returning true reports that this phase was handled.
            if (drawPhase == DrawPhase.AfterDrawElement && drawParams.Element is UltraButtonUIElement)
            {
                drawParams.DrawBorders(_borderStyle, _borderSide);
                return true;
            } //if 
            else
            { return false; }
        }//DrawElement
        public DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams)
        {
            // Only the button element asks for the after-draw phase, so DrawElement is called for
            // that phase alone and every other element draws normally.
            if (drawParams.Element is UltraButtonUIElement)
                return DrawPhase.AfterDrawElement;
            else
                return DrawPhase.None;
        }
        #endregion IUIElementDrawFilter Members
    }
}
