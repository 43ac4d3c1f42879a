/*
 * Customizes an Infragistics UltraMessageBox by acting as a UI element creation filter. After the
 * library builds each element, AfterCreateChildElements swaps in its own parts. For the button
 * area, it clears the stock buttons and lays out its own flat image buttons. It builds them from a
 * list made once in the constructor from the requested MessageBoxButtons, and adds an optional
 * check box whose state is written back to the shared UltraMessageBoxInfoEx. Arrow and Tab keys,
 * hooked through the message box control's PreviewKeyDown, move a wrapping active index and dirty
 * the message box element so the buttons are rebuilt with a new default. Clicking a button sets
 * the owning form's DialogResult and closes it.
 */
using System;
using System.ComponentModel;
using System.Security;
using System.Security.Permissions;
using Infragistics.Win;
using Infragistics.Win.UltraMessageBox;
using Infragistics.Win.UltraWinEditors;
using System.Drawing;

using System.Windows.Forms;

namespace SELVOLIO.SA.Core.UI
{
    /// <summary>
    /// Keeps the state for one UltraMessageBoxInfoEx: the logical button list, the active index and
    /// the message box elements and control captured during creation.
    /// </summary>
    internal class UltraMessageBoxManagerExCreationFilter : IUIElementCreationFilter
    {
        #region Sub-classes

        private class MyCheckIndicatorUIElement : Infragistics.Win.CheckIndicatorUIElement
        {

            /// <summary>
            /// Passes the check box element for both base constructor arguments.
            /// </summary>
            public MyCheckIndicatorUIElement(CheckBoxUIElement parent)
                : base(parent, parent)
            {
            }

            protected override void DrawForeground(ref UIElementDrawParams drawParams)
            {
                // CheckBoxGlyphInfo is static and shared by every check box drawn in the process,
                // so the current value is saved before being swapped.
                GlyphInfoBase saveInfo = UIElementDrawParams.CheckBoxGlyphInfo;
                try
                {
                    UIElementDrawParams.CheckBoxGlyphInfo = GetGlyphInfo();
                    drawParams.AppearanceData.ForeColor = Color.Red;

                    base.DrawForeground(ref drawParams);
                }
                finally
                {
                    // Restored in finally so an exception during base drawing does not leave the
                    // custom glyph in place for other check boxes.
                    UIElementDrawParams.CheckBoxGlyphInfo = saveInfo;
                }
            }

            /// <summary>
            /// Returning false skips theme drawing, so the indicator is drawn by DrawForeground
            /// with the swapped glyph and red fore color.
            /// </summary>
            protected override bool DrawTheme(ref UIElementDrawParams drawParams)
            {
                return false;
            }

            /// <summary>
            /// Builds a new glyph set on every call: 18x18, base color RGB 64,64,128, and the
            /// Office 2013 disabled button fore color for the checked, unchecked and indeterminate
            /// states. The ScenicRibbon value read first is replaced before return.
            /// </summary>
            protected static GlyphInfoBase GetGlyphInfo()
            {
                GlyphInfoBase info = UIElementDrawParams.ScenicRibbonCheckBoxGlyphInfo;

                CheckBoxGlyphSettings settings = new CheckBoxGlyphSettings();
                settings.BaseColor = Color.FromArgb(64, 64, 128);
                settings.CheckedAppearances.DisabledAppearance.ForeColor = Office2013ColorTable.Colors.ButtonForeColorDisabled;
                settings.UncheckedAppearances.DisabledAppearance.ForeColor = Office2013ColorTable.Colors.ButtonForeColorDisabled;
                settings.IndeterminateAppearances.DisabledAppearance.ForeColor = Office2013ColorTable.Colors.ButtonForeColorDisabled;
                settings.Size = new Size(18, 18);

                info = settings.ToGlyphInfo();

                return info;
            }
        }

        /// <summary>
        /// Check box element that exposes a CheckedChanged event, raised from OnCheckStateChange
        /// after the base handling.
        /// </summary>
        private class MyCheckBoxUIElement : CheckBoxUIElement
        {
            public MyCheckBoxUIElement(UIElement parent)
                : base(parent)
            {
            }

            public event EventHandler CheckedChanged;

            /// <summary>
            /// Each handler runs inside its own try, so an exception in one is swallowed and the
            /// rest still run. A handler whose target is an ISynchronizeInvoke that needs a thread
            /// switch is called through Invoke instead of directly.
            /// </summary>
            private void FireCheckedChanged()
            {
                if (CheckedChanged != null)
                {
                    EventArgs e = new EventArgs();

                    // Invoke the event handler just like the .NET 
                    // runtime does.
                    foreach (EventHandler eh in CheckedChanged.GetInvocationList())
                    {
                        ISynchronizeInvoke isi = eh.Target as ISynchronizeInvoke;
                        try
                        {
                            if (isi != null && isi.InvokeRequired)
                            {
                                isi.Invoke(CheckedChanged, new object[] { this, e });
                            }
                            else
                            {
                                eh(this, e);
                            }
                        }
                        catch
                        {
                            //// Exceptions should not propagate
                        }
                    }
                }
            }

            protected override void OnCheckStateChange()
            {
                base.OnCheckStateChange();

                // Fire our new CheckChanged event.
                FireCheckedChanged();
            }

        }

        /// <summary>
        /// Describes one logical button: its type, the shared info object and a size. It lives for
        /// the life of the filter, while the UI elements showing it are recreated on each button
        /// area build.
        /// </summary>
        private class MyMessageBoxButton
        {
            protected string _text = "";
            protected MessageBoxButtonType _messageBoxButtonType = MessageBoxButtonType.OK;
            protected UltraMessageBoxInfoEx _messageBoxInfoEx = null;
            protected Size _buttonSize = Size.Empty;


            public MyMessageBoxButton(MessageBoxButtonType type, UltraMessageBoxInfoEx messageBoxInfoEx)
            {
                _messageBoxButtonType = type;
                _messageBoxInfoEx = messageBoxInfoEx;
                _text = "";
            }

            /// <summary>
            /// An unset size falls back to 80x26. Layout uses only the width and takes the height
            /// from the button area.
            /// </summary>
            public Size ButtonSize
            {
                get
                {
                    if (_buttonSize.IsEmpty)
                    {
                        return new Size(80, 26);
                    }
                    return _buttonSize;
                }
                set
                {
                    _buttonSize = value;
                }
            }

            public MessageBoxButtonType MessageBoxButtonType
            {
                get
                {
                    return _messageBoxButtonType;
                }
            }

            public UltraMessageBoxInfoEx MessageBoxInfo
            {
                get
                {
                    return _messageBoxInfoEx;
                }
            }

            public string Text
            {
                get
                {
                    return _text;
                }
                set
                {
                    _text = value;
                }
            }


        }

        /// <summary>
        /// Flat, borderless button element that draws a gray border without a bottom edge, a white
        /// or hover-light background, and an image next to its text. Clicking it closes the owning
        /// form with a matching DialogResult.
        /// </summary>
        private class MyMessageBoxButtonUIElement : ButtonUIElement
        {

            protected UIElementButtonStyle buttonStyle = UIElementButtonStyle.FlatButtonBorderless;
            protected MyMessageBoxButton _messageBoxButton = null;
            protected bool _allowFocusRect = true;


            public MyMessageBoxButtonUIElement(UIElement parent, MyMessageBoxButton messageBoxButton)
            : base(parent)
            {
                _messageBoxButton = messageBoxButton;
                this.Text = messageBoxButton.Text;
            }

            public bool AllowFocusRect
            {
                get
                {
                    return _allowFocusRect;
                }
                set
                {
                    _allowFocusRect = value;
                }
            }

            public UIElementButtonStyle StyleOfButton
            {
                get
                {
                    return this.buttonStyle;
                }
                set
                {
                    this.buttonStyle = value;
                }
            }

            /// <summary>
            /// The base style is overridden as read-only here, so it reports whatever StyleOfButton
            /// last set, starting as FlatButtonBorderless.
            /// </summary>
            public override UIElementButtonStyle ButtonStyle
            {
                get
                {
                    return this.buttonStyle;
                }
            }

            public MyMessageBoxButton Button
            {
                get
                {
                    return _messageBoxButton;
                }
                set
                {
                    _messageBoxButton = value;
                }
            }


            /// <summary>
            /// Adds a fixed set of property flags to the request before the base resolves the
            /// appearance, then swaps the text child for an image-and-text element using the
            /// resolved values.
            /// </summary>
            protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
            {
                requestedProps |= (AppearancePropFlags)137438953471;
                base.InitAppearance(ref appearance, ref requestedProps);
                this.ReplaceTextElement(appearance);
            }


            protected override void DrawBorders(ref UIElementDrawParams drawParams)
            {
                Color color = Color.FromKnownColor(KnownColor.Gray);

                // Only the left, top and right sides are drawn, in solid gray, over the element's
                // drawing rect.
                drawParams.DrawBorders(UIElementBorderStyle.Solid, Border3DSide.Left | Border3DSide.Top | Border3DSide.Right, color, drawParams.ElementDrawingRect, drawParams.ElementDrawingClipRect);
            }

            protected override void DrawBackColor(ref UIElementDrawParams drawParams)
            {
                // Hover gets ControlLight and otherwise white; the color is set on the draw params
                // before the base fills the background with it.
                if (this.IsMouseOver)
                {
                    drawParams.AppearanceData.BackColor = Color.FromKnownColor(KnownColor.ControlLight);
                }
                else
                {
                    drawParams.AppearanceData.BackColor = Color.FromKnownColor(KnownColor.White);
                }

                base.DrawBackColor(ref drawParams);
            }

            protected override bool DrawsFocusRect
            {
                get
                {
                    // A focus rect shows only when allowed and this is the default button.
                    // Elements made by CreateButtonElement have it turned off.
                    return _allowFocusRect ? this.IsDefaultButton : false;
                }
            }


            protected override void DrawFocus(ref UIElementDrawParams drawParams)
            {
                if (_allowFocusRect)
                {
                    Rectangle r = drawParams.ElementDrawingRect;
                    // Shrinks the rect one pixel on each side so the focus line sits inside the
                    // border.
                    r.Inflate(-1, -1);
                    drawParams.DrawFocusRectangle(r); // draw a focus rect around the element 
                }
            }


            protected override void DrawImage(ref UIElementDrawParams drawParams)
            {
                base.DrawImage(ref drawParams);
            }



            protected override void OnClick()
            {
                // Only a click with the left button pressed closes the dialog; if no form is
                // found, the base click behavior runs instead.
                if (this.leftButtonDown)
                {
                    Form parentForm = FindForm(this.Control);
                    if (parentForm != null)
                    {
                        // Help and any unmapped type give DialogResult.None.
                        parentForm.DialogResult = DialogResultFromButtonType(_messageBoxButton.MessageBoxButtonType);
                        parentForm.Close();
                        return;
                    }
                }
                base.OnClick();
            }



            /// <summary>
            /// Acts only when the first child is a TextUIElement. That child is removed and an
            /// ImageAndTextUIElementEx with the same rect and text is added at the end, showing the
            /// image scaled to 32x32 beside centered text.
            /// </summary>
            protected void ReplaceTextElement(AppearanceData appearance)
            {
                TextUIElement textUIElement = this.ChildElements[0] as TextUIElement;
                if (textUIElement != null)
                {
                    ImageAndTextUIElementEx imageWithText = new ImageAndTextUIElementEx(this);
                    imageWithText.Rect = textUIElement.Rect;
                    imageWithText.Text = textUIElement.Text;
                    imageWithText.TextPlacement = TextPlacement.Center;
                    imageWithText.ScaledImageSize = new Size(32, 32);
                    imageWithText.ScaleImage = ScaleImage.Always;
                    imageWithText.ImagePadding = new Size(6, 1); // 6 pixels to the left
                    // The element's own Appearance wins when present, and CreateButtonElement
                    // always sets one; otherwise the resolved appearance passed in is used.
                    if (this.Appearance != null)
                    {
                        imageWithText.Image = this.Appearance.Image as Image;
                        imageWithText.ImageHAlign = this.Appearance.ImageHAlign;
                        imageWithText.ImageVAlign = this.Appearance.ImageVAlign;
                        imageWithText.TextHAlign = this.Appearance.TextHAlign;
                        imageWithText.TextVAlign = this.Appearance.TextVAlign;
                    }
                    else
                    {
                        imageWithText.Image = appearance.Image as Image;
                        imageWithText.ImageHAlign = appearance.ImageHAlign;
                        imageWithText.ImageVAlign = appearance.ImageVAlign;
                        imageWithText.TextHAlign = appearance.TextHAlign;
                        imageWithText.TextVAlign = appearance.TextVAlign;
                    }

                    this.ChildElements.Remove(textUIElement);
                    this.ChildElements.Add(imageWithText);
                }
            }

            internal static DialogResult DialogResultFromButtonType(MessageBoxButtonType type)
            {
                switch (type)
                {
                    case MessageBoxButtonType.OK: return DialogResult.OK;
                    case MessageBoxButtonType.Cancel: return DialogResult.Cancel;
                    case MessageBoxButtonType.Abort: return DialogResult.Abort;
                    case MessageBoxButtonType.Retry: return DialogResult.Retry;
                    case MessageBoxButtonType.Ignore: return DialogResult.Ignore;
                    case MessageBoxButtonType.Yes: return DialogResult.Yes;
                    case MessageBoxButtonType.No: return DialogResult.No;
                    default: return DialogResult.None;
                }
            }

            /// <summary>
            /// Asserts the UIPermission for all windows so Control.FindForm can walk up parent
            /// windows under code access security. A SecurityException yields null, which OnClick
            /// treats as no form and which makes the form widening in AfterCreateChildElements
            /// skip.
            /// </summary>
            internal static Form FindForm(Control control)
            {
                try
                {
                    UIPermission uip = new UIPermission(UIPermissionWindow.AllWindows);
                    uip.Assert();
                    return control.FindForm();
                }
                catch (SecurityException)
                {
                    return null;
                }
            }

        }
        #endregion Sub-classes

        #region Member variables

        /// <summary>
        /// Shared options object read by every build step; the check box writes its state back into
        /// it.
        /// </summary>
        UltraMessageBoxInfoEx _messageBoxInfoEx = null;
        /// <summary>
        /// Replaced with a new element whenever the button area is rebuilt with ShowCheckBox set.
        /// </summary>
        MyCheckBoxUIElement _myCheckBox = null;
        MyMessageBoxButtonUIElement _defaultButton = null;
        /// <summary>
        /// Logical buttons in display order, left to right. The list is built once in the
        /// constructor and indexed by _activeButtonIndex.
        /// </summary>
        System.Collections.Generic.List<MyMessageBoxButton> _buttons = null;

        /// <summary>
        /// Set on the first button area build so the PreviewKeyDown handler is attached only once.
        /// </summary>
        MessageBoxControl _messageBoxControl = null;
        /// <summary>
        /// Captured when the message box element is created; used to dirty child elements on focus
        /// moves and to find the form.
        /// </summary>
        MessageBoxUIElement _messageBoxUIElement = null;

        /// <summary>
        /// The value -2 means not yet computed; GetActiveButtonIndex replaces it with the index
        /// derived from DefaultButton on first use.
        /// </summary>
        int _activeButtonIndex = -2;
        #endregion Member variables

        #region Constructor

        public UltraMessageBoxManagerExCreationFilter() : this(null)
        {
        }

        /// <summary>
        /// Builds the logical button list immediately from the info's Buttons, so the buttons must
        /// be configured before construction; later changes to Buttons are not picked up.
        /// </summary>
        public UltraMessageBoxManagerExCreationFilter(UltraMessageBoxInfoEx messageBoxInfoEx)
        {
            _messageBoxInfoEx = messageBoxInfoEx;
            this.CreateButtons(messageBoxInfoEx.Buttons, messageBoxInfoEx);
        }

        #endregion Constructor

        #region Helper functions

        /// <summary>
        /// Adds buttons in the same order as the standard message box: OKCancel gives OK, Cancel;
        /// YesNoCancel gives Yes, No, Cancel; AbortRetryIgnore gives Abort, Retry, Ignore. Help is
        /// appended last only when ShowHelpButton is True, not Default.
        /// </summary>
        private void CreateButtons(MessageBoxButtons messageBoxButtons, UltraMessageBoxInfoEx messageBoxInfoEx)
        {
            _buttons = new System.Collections.Generic.List<MyMessageBoxButton>();

            // OK
            if (messageBoxButtons == MessageBoxButtons.OK || messageBoxButtons == MessageBoxButtons.OKCancel)
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.OK, messageBoxInfoEx));
            }
            // Retry
            if (messageBoxButtons == MessageBoxButtons.RetryCancel)
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Retry, messageBoxInfoEx));
            }
            // Yes No
            if (messageBoxButtons == MessageBoxButtons.YesNo || messageBoxButtons == MessageBoxButtons.YesNoCancel)
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Yes, messageBoxInfoEx));
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.No, messageBoxInfoEx));
            }
            // Cancel
            if (messageBoxButtons == MessageBoxButtons.OKCancel || messageBoxButtons == MessageBoxButtons.RetryCancel ||
                messageBoxButtons == MessageBoxButtons.YesNoCancel)
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Cancel, messageBoxInfoEx));
            }
            // Abort Retry Ignore
            if (messageBoxButtons == MessageBoxButtons.AbortRetryIgnore)
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Abort, messageBoxInfoEx));
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Retry, messageBoxInfoEx));
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Ignore, messageBoxInfoEx));
            }

            // Help
            if (messageBoxInfoEx.ShowHelpButton == (DefaultableBoolean.True))
            {
                _buttons.Add(new MyMessageBoxButton(MessageBoxButtonType.Help, messageBoxInfoEx));
            }
        }

        /// <summary>
        /// Clears the stock buttons and lays out one element per logical button, each as tall as
        /// the area's inner rect and as wide as its ButtonSize, placed edge to edge with no gap.
        /// The element at the active index is marked as the default.
        /// </summary>
        private void CreateButtonElements(Infragistics.Win.UltraMessageBox.ButtonAreaUIElement buttonAreaUIElement, UltraMessageBoxInfoEx messageBoxInfoEx)
        {
            Infragistics.Win.HAlign buttonAlignment = messageBoxInfoEx.ButtonAlignment;

            MyMessageBoxButtonUIElement button = null;
            Size buttonSize = Size.Empty;
            int x = 0, y = 0;
            int activeButtonIndex = GetActiveButtonIndex();

            // remove all from the collection now, since will be added later
            buttonAreaUIElement.ChildElements.Clear();

            // Determine where to start based the alignment
            if (buttonAlignment == HAlign.Right)
            {
                // For right alignment, it walks backwards from the right edge and inserts each
                // element at index 0, so ChildElements stays left to right. Example: Right 400 and
                // two 80-wide buttons put the last one at 320 and the first at 240.
                x = buttonAreaUIElement.RectInsideBorders.Right;
                for (int i = _buttons.Count - 1; i >= 0; i--)
                {
                    button = this.CreateButtonElement(buttonAreaUIElement, _buttons[i]);
                    buttonSize = _buttons[i].ButtonSize;
                    x -= buttonSize.Width;
                    y = buttonAreaUIElement.RectInsideBorders.Y;
                    button.Rect = new Rectangle(x, y, buttonSize.Width, buttonAreaUIElement.RectInsideBorders.Height);

                    if (i == activeButtonIndex)
                    {
                        button.IsDefaultButton = true;
                    }

                    buttonAreaUIElement.ChildElements.Insert(0, button);
                }
            }
            else
            {
                if (buttonAlignment == HAlign.Center)
                {
                    // Example: Right 400 with two 80-wide buttons gives a total of 20 + 160 + 8 =
                    // 188, so x starts at (400 - 188) / 2 = 106.
                    int totalWidthOfButtons = this.GetMinWidthBasedOnButtons();

                    // determine the starting left pos
                    x = (buttonAreaUIElement.RectInsideBorders.Right - totalWidthOfButtons) / 2;
                }
                else
                {
                    // Left alignment, or any alignment other than Right and Center, starts at the
                    // inner left edge.
                    x = buttonAreaUIElement.RectInsideBorders.X;
                }

                for (int i = 0; i < _buttons.Count; i++)
                {
                    button = this.CreateButtonElement(buttonAreaUIElement, _buttons[i]);
                    buttonSize = _buttons[i].ButtonSize;
                    y = buttonAreaUIElement.RectInsideBorders.Y;
                    button.Rect = new Rectangle(x, y, buttonSize.Width, buttonAreaUIElement.RectInsideBorders.Height);

                    if (i == activeButtonIndex)
                    {
                        button.IsDefaultButton = true;
                    }

                    buttonAreaUIElement.ChildElements.Add(button);

                    x += buttonSize.Width;
                }
            }
        }

        private MyMessageBoxButtonUIElement CreateButtonElement(Infragistics.Win.UltraMessageBox.ButtonAreaUIElement parent, MyMessageBoxButton button)
        {
            // Each element gets a fresh Appearance with left-aligned, vertically centered text and
            // the icon for its type; ReplaceTextElement later reads these values.
            MyMessageBoxButtonUIElement element = new MyMessageBoxButtonUIElement(parent, button);
            if (element != null)
            {
                element.AllowFocusRect = false; // Don't show focus rect in list. It is committed with border and appearance.
                element.Appearance = new Infragistics.Win.Appearance();
                element.Appearance.TextHAlign = HAlign.Left;
                element.Appearance.TextVAlign = VAlign.Middle;
                element.Appearance.Image = GetImageFromButtonType(button.MessageBoxButtonType);
                element.Appearance.ImageHAlign = HAlign.Center;
            }
            return element;
        }

        private void CreateCheckBoxElement(Infragistics.Win.UltraMessageBox.ButtonAreaUIElement element, UltraMessageBoxInfoEx messageBoxInfoEx)
        {
            // Does nothing unless ShowCheckBox is set. The check box fills the area inset 10 px
            // left and right and 3 px top and bottom: an inner rect of 0,0,400,40 gives
            // 10,3,380,34. It overlaps the buttons until a button's child creation shrinks it.
            if (messageBoxInfoEx != null && messageBoxInfoEx.ShowCheckBox)
            {
                _myCheckBox = new MyCheckBoxUIElement(element);
                int x, y;
                int width = element.RectInsideBorders.Width - (2 * 10);
                int height = element.RectInsideBorders.Height - 6;
                x = element.RectInsideBorders.X + 10;
                y = element.RectInsideBorders.Y + 3;

                _myCheckBox.Rect = new Rectangle(x, y, width, height);
                // A null CheckBoxText becomes empty, and the initial state comes from the info
                // object.
                _myCheckBox.Text = messageBoxInfoEx.CheckBoxText ?? "";
                _myCheckBox.TextHAlign = HAlign.Left;
                _myCheckBox.TextVAlign = VAlign.Middle;
                _myCheckBox.CheckState = messageBoxInfoEx.CheckBoxCheckState;
                // A new box and a new subscription are made on each rebuild, and the handler reads
                // _myCheckBox, which is the latest box.
                _myCheckBox.CheckedChanged += new EventHandler(_myCheckBox_CheckedChanged);
                element.ChildElements.Add(_myCheckBox);
            }
        }

        /// <summary>
        /// Writes the new state back to the info object, then updates the default button's text and
        /// image for that state.
        /// </summary>
        private void _myCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            if (_messageBoxInfoEx != null)
            {
                _messageBoxInfoEx.CheckBoxCheckState = _myCheckBox.CheckState;
                this.SetDefaultButtonText();

                this.SetDefaultButtonImage();
            }
        }

        /// <summary>
        /// Moves the active index forward with wrap-around: with three buttons, 2 goes to 3 and
        /// resets to 0. Dirtying the message box element's children causes the button area to be
        /// built again, which marks the new index as default.
        /// </summary>
        private void FocusNextButton()
        {
            if (_buttons.Count > 0)
            {
                _activeButtonIndex++;

                if (!(_activeButtonIndex < _buttons.Count))
                    _activeButtonIndex = 0; // reset to 0

                if (_messageBoxUIElement != null)
                {
                    _messageBoxUIElement.DirtyChildElements(true);
                }
            }
        }

        /// <summary>
        /// Backward counterpart of FocusNextButton: with three buttons, 0 goes to -1 and wraps to
        /// 2.
        /// </summary>
        private void FocusPreviousButton()
        {
            if (_buttons.Count > 0)
            {
                _activeButtonIndex--;

                if (_activeButtonIndex < 0)
                    _activeButtonIndex = _buttons.Count - 1;

                if (_messageBoxUIElement != null)
                {
                    _messageBoxUIElement.DirtyChildElements(true);
                }
            }
        }

        /// <summary>
        /// MessageBoxDefaultButton values are multiples of 0x100 (Button1 0, Button2 0x100, Button3
        /// 0x200), so dividing gives 0, 1 or 2. An index past the list falls back to 0: Button3
        /// with YesNo gives 2, which becomes 0. The result is cached in the field.
        /// </summary>
        private int GetActiveButtonIndex()
        {
            if (_activeButtonIndex == -2)
            {
                _activeButtonIndex = (int)_messageBoxInfoEx.DefaultButton / 0x100;
                if (!(_activeButtonIndex < _buttons.Count))
                {
                    _activeButtonIndex = 0;// default index to 0
                }
            }

            return _activeButtonIndex;
        }

        /// <summary>
        /// Affirmative types (OK, Retry, Yes) share one resource image and negative ones (Cancel,
        /// Abort, Ignore, No) share another. Help and anything else get no image.
        /// </summary>
        private static Image GetImageFromButtonType(MessageBoxButtonType type)
        {
            switch (type)
            {
                case MessageBoxButtonType.OK:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_ok2_32x32;

                case MessageBoxButtonType.Cancel:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_cancel_32x32;

                case MessageBoxButtonType.Abort:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_cancel_32x32;

                case MessageBoxButtonType.Retry:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_ok2_32x32;

                case MessageBoxButtonType.Ignore:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_cancel_32x32;

                case MessageBoxButtonType.Yes:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_ok2_32x32;

                case MessageBoxButtonType.No:
                    return SELVOLIO.SA.Core.UI.Properties.Resources.o_cancel_32x32;

                default:
                    return null;
            }
        }

        /// <summary>
        /// In MessageBoxIcon, Information, Error and Warning share values with Asterisk, Hand and
        /// Exclamation, so those cases cover them too. None and unlisted icons give null.
        /// </summary>
        private static Image GetImageFromIconType(MessageBoxIcon icon)
        {
            Image img = null;
            switch (icon)
            {
                case MessageBoxIcon.None:

                    break;

                case MessageBoxIcon.Asterisk:
                    img = SELVOLIO.SA.Core.UI.Properties.Resources.o_information_blue_32x32;
                    break;

                case MessageBoxIcon.Hand:
                    img = SELVOLIO.SA.Core.UI.Properties.Resources.o_error_32x32;
                    break;

                case MessageBoxIcon.Exclamation:
                    img = SELVOLIO.SA.Core.UI.Properties.Resources.o_exclamation_blue_32x32;
                    break;

                case MessageBoxIcon.Question:
                    img = SELVOLIO.SA.Core.UI.Properties.Resources.o_question_blue_32x32;
                    break;
            }

            return img;
        }

        /// <summary>
        /// Sums the button widths, adds 8 px for each gap between neighbours, and adds a base
        /// margin of 20 for centered buttons or 54 otherwise. Example: three 80-wide left-aligned
        /// buttons give 54 + 240 + 16 = 310. With no buttons, the gap term is -8.
        /// </summary>
        private int GetMinWidthBasedOnButtons()
        {
            const int HORIZONTAL_OFFSET = 8;
            int min = 0;
            if (_messageBoxInfoEx.ButtonAlignment == HAlign.Center)
            {
                min = 20;
            }
            else
            {
                min = 54;
            }

            for (int i = 0; i < _buttons.Count; i++)
            {
                min += _buttons[i].ButtonSize.Width;
            }
            return min + (HORIZONTAL_OFFSET * (_buttons.Count - 1));
        }

        /// <summary>
        /// Left, Up and Ctrl+Tab move backward; Tab, Right and Down move forward. Other keys,
        /// including Shift+Tab, change nothing.
        /// </summary>
        private bool ProcessDialogKey(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Left:
                case Keys.Up:
                case Keys.Tab | Keys.Control:
                    this.FocusPreviousButton();
                    return false;

                case Keys.Tab:
                case Keys.Right:
                case Keys.Down:
                    this.FocusNextButton();
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Acts only when the default-button element is set, is flagged as default, and the info
        /// object enables the option. Checked picks the Checked text; any other state, including
        /// Indeterminate, picks the UnChecked text.
        /// </summary>
        private void SetDefaultButtonText()
        {
            if (_defaultButton != null && _defaultButton.IsDefaultButton && MessageBoxInfoEx.CheckBoxAffectOKButtonText)
            {
                if (_messageBoxInfoEx.CheckBoxCheckState == CheckState.Checked)
                {
                    _defaultButton.Text = _messageBoxInfoEx.CheckBoxOKButtonText_Checked;
                }
                else
                {
                    _defaultButton.Text = _messageBoxInfoEx.CheckBoxOKButtonText_UnChecked;
                }
            }
        }

        /// <summary>
        /// Same rule as SetDefaultButtonText, applied to the element's Appearance image.
        /// </summary>
        private void SetDefaultButtonImage()
        {
            if (_defaultButton != null && _defaultButton.IsDefaultButton && MessageBoxInfoEx.CheckBoxAffectOKButtonImage)
            {
                if (_messageBoxInfoEx.CheckBoxCheckState == CheckState.Checked)
                {
                    _defaultButton.Appearance.Image = _messageBoxInfoEx.CheckBoxOKButtonImage_Checked;
                }
                else
                {
                    _defaultButton.Appearance.Image = _messageBoxInfoEx.CheckBoxOKButtonImage_UnChecked;
                }
            }
        }
        #endregion HelperFunctions

        /// <summary>
        /// Backs the same field the filter reads everywhere; replacing it does not rebuild the
        /// button list made in the constructor.
        /// </summary>
        public UltraMessageBoxInfoEx MessageBoxInfoEx
        {
            get
            {
                return _messageBoxInfoEx;
            }
            set
            {
                _messageBoxInfoEx = value;
            }
        }

        #region IUIElementCreationFilter implemention


        /// <summary>
        /// Returning false lets the library create its default children first, which
        /// AfterCreateChildElements then adjusts or replaces.
        /// </summary>
        public virtual bool BeforeCreateChildElements(UIElement parent)
        {
            return false;
        }

        /// <summary>
        /// Called after each element builds its children. The branch is chosen by the parent's
        /// type, tested in the order written, so only the first matching branch runs.
        /// </summary>
        public virtual void AfterCreateChildElements(UIElement parent)
        {
            if (parent is ButtonAreaUIElement)
            {
                // Create the buttons
                this.CreateButtonElements(parent as ButtonAreaUIElement, _messageBoxInfoEx);

                // create the check box
                this.CreateCheckBoxElement(parent as ButtonAreaUIElement, _messageBoxInfoEx);

                // Associate with the MessageBoxControl, so that we can override preview key down
                if (_messageBoxControl == null)
                {
                    // The null check keeps the PreviewKeyDown handler from being attached again
                    // when the button area is rebuilt on later focus moves.
                    _messageBoxControl = parent.Control as MessageBoxControl;                    
                    _messageBoxControl.PreviewKeyDown += delegate(object s1, PreviewKeyDownEventArgs e1)
                    {
                        this.ProcessDialogKey(e1.KeyData);
                    };
                }
            }
            else if (parent is TextUIElement && parent.Parent is CheckBoxUIElement)
            {
                ((TextUIElement)parent).WrapText = true;
            }
            else if (parent is MyMessageBoxButtonUIElement)
            {
                // When a button builds its children and a check box in the same area reaches
                // within 10 px of the button's left edge, the check box is shrunk to end 10 px
                // before it. Example: a check box at X 10 and a button at X 240 give a width of
                // 220.
                MyMessageBoxButtonUIElement buttonUIElement = parent as MyMessageBoxButtonUIElement;

                CheckBoxUIElement checkBoxUIElement = buttonUIElement.Parent.GetDescendant(typeof(CheckBoxUIElement)) as CheckBoxUIElement;

                if (checkBoxUIElement != null && checkBoxUIElement.Rect.Right > buttonUIElement.Rect.X - 10)
                {
                    // Adjust the size of the checkbox
                    int width = buttonUIElement.Rect.X - checkBoxUIElement.Rect.X - 10;
                    int height = checkBoxUIElement.Rect.Height;

                    int x, y;
                    x = checkBoxUIElement.Rect.X;
                    y = checkBoxUIElement.Rect.Y;

                    checkBoxUIElement.Rect = new Rectangle(x, y, width, height);


                    // The form is then widened to fit the buttons plus the caption, measured with
                    // an auto-sized UltraCheckEditor that is never added to the form. Math.Max
                    // means the form only grows. This step needs _messageBoxUIElement, captured in
                    // the MessageBoxUIElement branch.
                    Form msgBoxForm = MyMessageBoxButtonUIElement.FindForm(_messageBoxUIElement.Control);
                    if (msgBoxForm != null)
                    {
                        UltraCheckEditor checkEditor = new UltraCheckEditor();
                        checkEditor.AutoSize = true;
                        checkEditor.Text = checkBoxUIElement.Text;

                        width = Math.Max(this.GetMinWidthBasedOnButtons() + checkEditor.Width, msgBoxForm.Size.Width);

                        msgBoxForm.Size = new Size(width, msgBoxForm.Size.Height);
                    }
                }
            }
            else if (parent is ImageAndFormattedTextUIElementEx)
            {
                // Replace the Image
                ImageAndFormattedTextUIElementEx iftUIElement = parent as ImageAndFormattedTextUIElementEx;
                // Replaces the library's icon with the application resource for the configured
                // MessageBoxIcon; a null result leaves no image.
                iftUIElement.Image = GetImageFromIconType(_messageBoxInfoEx.Icon);
            }
            else if (parent is MessageBoxUIElement)
            {
                // Kept for focus moves and form lookup. FocusNextButton and FocusPreviousButton
                // skip dirtying while it is still null.
                _messageBoxUIElement = parent as MessageBoxUIElement;
            }
        }


        #endregion IUIElementCreationFilter implemention
    }
}
