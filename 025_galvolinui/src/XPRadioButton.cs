/*
 * A radio button that is always flat and draws itself in one of two ways, chosen by Appearance.
 * With Button appearance it keeps the base painting and adds edge lines whose widths come from
 * FlatAppearanceBorderWidths. With any other appearance it paints only the background and hands
 * the box, check and text to staticFuncs.renderRadioCheckButton, along with the box style, spacing
 * and a hover flag. The hover flag is set by mouse enter and leave and also by key down and up.
 * AutoSize enlarges the base preferred size to make room for the box spacing. Shift+F3 shows a
 * message box with version and parent-type details.
 */
using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;

namespace galvolin.ui
{
    /// <summary>
    /// radio button with flat, self-drawn box and configurable border widths.
    /// </summary>
    [ToolboxBitmapAttribute(typeof(UIGlobalVars), "galvolin.ui.Resources.XPRadioButtonCtl.bmp")]
    [DescriptionAttribute("SELVOLIO NET XPRadioButton")]
    public class XPRadioButton : RadioButton
    {
        /// <summary>
        /// Line width in pixels for each edge of the Button-appearance border; an edge whose width
        /// is 0 or less is not drawn.
        /// </summary>
        private System.Windows.Forms.Padding _border_widths;
        /// <summary>
        /// Passed to renderRadioCheckButton as the hover state; key presses set it as well as the
        /// mouse.
        /// </summary>
        private bool _mouse_hover;
        
        /// <summary>
        /// constructor
        /// </summary>
        public XPRadioButton()
            : base()
        {
            Style = BoxStyle.Round;
            // Sets the inherited property directly, because this class's own FlatStyle setter
            // discards assignments.
            base.FlatStyle = FlatStyle.Flat;
            BoxTextSpacing = 5;
            _border_widths = new System.Windows.Forms.Padding(1, 1, 1, 1);

            InitializeComponent();
        }

        /// <summary>
        /// in Eigenschaftenfenster definierte Randbreite
        /// </summary>
        [DefaultValue(typeof(System.Windows.Forms.Padding), "1, 1, 1, 1")]
        public System.Windows.Forms.Padding FlatAppearanceBorderWidths
        {
            get { return _border_widths; }
            set { _border_widths = value; }
        }	
        
        #region Overrides
        
        protected override void OnMouseEnter(EventArgs eventargs)
        {
            _mouse_hover = true;
            base.OnMouseEnter(eventargs);
        }
        
        protected override void OnMouseLeave(EventArgs eventargs)
        {
            _mouse_hover = false;
            base.OnMouseLeave(eventargs);
        }

        /// <summary>
        /// With AutoSize, the width grows by BoxTextSpacing + 2 and the height by 2, with a minimum
        /// height of 16. For example, a base size of 80x13 with spacing 5 gives 87x16, and a base
        /// size of 80x20 gives 87x22.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            if (AutoSize)
            {
                Size pSize = base.GetPreferredSize(proposedSize);
              
                // As a side effect, this raises the public BoxTextSpacing property to 3 whenever
                // it is lower.
                if (BoxTextSpacing < 3)
                    BoxTextSpacing = 3;
                pSize.Width = (pSize.Width = pSize.Width + (BoxTextSpacing + 2));
                if (pSize.Height > 14)
                    pSize.Height = (pSize.Height + 2);
                else
                    pSize.Height = 16;


                return pSize;
            }
            else return base.GetPreferredSize(proposedSize);
        }
        /// <summary>
        /// Hidden from the property grid and from designer serialization. The getter always returns
        /// Flat and the setter ignores any value.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [DefaultValue("Flat")]
        public new FlatStyle FlatStyle
        {
            get { return FlatStyle.Flat; }
            set {  }
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            // FlatStyle here resolves to the property above, which always returns Flat, so this
            // branch is always taken.
            if (FlatStyle == FlatStyle.Flat)
            {
                // Button appearance keeps the base painting and adds edge lines; other appearances
                // are drawn entirely by renderRadioCheckButton.
                if (Appearance == Appearance.Button)
                {
                    base.OnPaint(e);

                    Pen p;
                    Color border_color = FlatAppearance.BorderColor;
                    if ((FlatAppearance != null) &&
                            (FlatAppearance.BorderColor != Color.Empty))
                    {
                        border_color = FlatAppearance.BorderColor;
                    }
                    else border_color = UIGlobalVars.DefaultBorderColorDark;

                    if (_border_widths.Left > 0)
                    {
                        p = new Pen(border_color, _border_widths.Left);
                        // Each edge runs along the outermost pixel row or column, hence Width - 1
                        // and Height - 1.
                        e.Graphics.DrawLine(p, 0, 0, 0, this.Height - 1);
                    }
                    if (_border_widths.Top > 0)
                    {
                        p = new Pen(border_color, _border_widths.Top);
                        e.Graphics.DrawLine(p, 0, 0, this.Width - 1, 0);
                    }
                    if (_border_widths.Right > 0)
                    {
                        p = new Pen(border_color, _border_widths.Right);
                        e.Graphics.DrawLine(p, this.Width - 1, 0, this.Width - 1, this.Height - 1);
                    }
                    if (_border_widths.Bottom > 0)
                    {
                        p = new Pen(border_color, _border_widths.Bottom);
                        e.Graphics.DrawLine(p, 0, this.Height - 1, this.Width - 1, this.Height - 1);
                    }
                }

                else
                {
                    // Only the background comes from the base class; the box, check mark and text
                    // are drawn by the shared renderer using the hover state, alignment and
                    // spacing.
                    base.OnPaintBackground(e);
                    staticFuncs.renderRadioCheckButton(this, e, Appearance,
                                                       FlatAppearanceBorderWidths, _mouse_hover,
                                                       Checked, Style, CheckAlign,
                                                       BoxTextSpacing);
                }
            }
        }
        #endregion

        #region public-properties
        /// <summary>
        /// Style of the box (round or square)
        /// </summary>
        [DefaultValue(BoxStyle.Round)]
        public BoxStyle Style
        { get; set; }

        /// <summary>
        /// Amount of pixel between text and box 
        /// </summary>
        [DefaultValue(5)]
        public int BoxTextSpacing
        { get; set; }

        #endregion


        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }

        /// <summary>
        /// Shift+F3 shows the ui assembly's product version and the type names of up to three
        /// parent levels; other keys go straight to the base handler. Any exception raised here is
        /// passed to Logger.AppendEx instead of propagating.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                // A pressed key shows the hover look until OnKeyUp clears it.
                _mouse_hover = true;
                switch (e.KeyCode)
                {
                    case Keys.F3:
                        if (e.Shift)
                        {
                            String strMsg = "ui-Version=" + FileVersionInfo.GetVersionInfo(UIGlobalVars.mAssembly.Location).ProductVersion;
                            if (Parent != null)
                            {
                                strMsg = strMsg + "\nParent: " + Parent.GetType().FullName;
                                if (Parent.Parent != null)
                                {
                                    strMsg = strMsg + "\nParent2: " + Parent.Parent.GetType().FullName;
                                    if (Parent.Parent.Parent != null)
                                        strMsg = strMsg + "\nParent3: " + Parent.Parent.Parent.GetType().FullName;
                                }
                            }
                            MessageBox.Show(this, strMsg, ".Net " + GetType().FullName,
                                                      MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        break;
                    default: break;

                }
                base.OnKeyDown(e);
            }
            catch (Exception eeeeh)
            {
                Logger.AppendEx(eeeeh);
            }
        }
        protected override void OnKeyUp(KeyEventArgs kevent)
        {
            _mouse_hover = false;
            base.OnKeyUp(kevent);
        }

        #region Dispose
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Disposes the components container created in InitializeComponent before the base class
        /// disposes.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion
	}
}
