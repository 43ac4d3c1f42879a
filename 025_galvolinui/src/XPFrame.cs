using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

// Beschreibung: Nachbildung des Frame- Controls.

namespace galvolin.ui
{
/// <summary>
/// Group box painted by its own code, chosen by Style. Abgerundet, Rechteckig and Klassik share one
/// branch, which clears the background and draws the caption. Only the first two also draw a 3D
/// frame whose top line runs through the middle of the caption. TaskpanePanel draws only the
/// caption, and other styles draw nothing in OnPaint. A solid border in BorderColor is added when
/// that color is not Transparent. The clip Region is rebuilt on resize and on Style changes, with
/// 4-pixel rounded corners for TaskpanePanel.
/// </summary>
[
System.Drawing.ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPFrameCtl.bmp"),
System.ComponentModel.Description("SELVOLIO NET Frame / GroupBox / Panel")
]

public class XPFrame : GroupBox
{
    private XPFameStyle iStyle;
    private XPCaptionAlignment iCaptionAlignment;
    private Color _border_color;

    public XPFrame()
    {
        _border_color = Color.Transparent;
        InitializeComponent();
    }

    /// <summary> 
    /// Verwendete Ressourcen bereinigen.
    /// </summary>
    /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
    protected override void Dispose(bool disposing)
    {
        base.Dispose(disposing);
    }

    #region Vom Komponenten-Designer generierter Code
    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung. 
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent()
    {
    }
    #endregion

    protected override void OnPaint(PaintEventArgs e)
    {

        // Width of the bevel step between the horizontal and vertical frame passes.
        int b = 2;


        switch (iStyle)
        {
            case XPFameStyle.Abgerundet:
            case XPFameStyle.Rechteckig:

            case XPFameStyle.Klassik:
                if (BackColor != Color.Transparent)
                {
                    e.Graphics.Clear(BackColor);
                }
                Rectangle r = this.ClientRectangle; Size s = new Size(); 
                Rectangle rTextPos = new Rectangle(); rTextPos.Y=1;rTextPos.X=6;rTextPos.Width=0;rTextPos.Height=0; 
                if (bShowCaption)
                {
                    if (Text.Length > 0)
                    {
                        // The caption is measured in bold, the font it is drawn in. The frame top
                        // moves down by half its height, for example 7 px for a 14 px caption, so
                        // that the line meets the caption's vertical middle.
                        s = TextRenderer.MeasureText(e.Graphics, Text, this.Font.SetBold(true));
                        r.Y += s.Height / 2;
                        r.Height -= s.Height / 2;
                        rTextPos.Width = s.Width + 1;
                        rTextPos.Height = s.Height;
                    }
                }
                switch (iStyle)
                { 
                    case XPFameStyle.Abgerundet:
                        r.X += 1;
                        r.Width -= 2;
                        r.Y += 1;
                        r.Height -= 2; break;
                    case XPFameStyle.Rechteckig:
                        r.X += 1;
                        r.Width -= 2;
                        r.Y += 1;
                        r.Height -= 2; break;
                    default: break;
                }
                // Klassik skips these bevels and only gets its caption drawn. The caption
                // rectangle is removed from the clip first, so the top line does not cross the
                // text.
                if (iStyle != XPFameStyle.Klassik)
                {
                    r.X += b - 1;
                    r.Width -= 2 * b;
                    Rectangle rect = new Rectangle(r.X, r.Y, r.Width, r.Height);

                    e.Graphics.ExcludeClip((rTextPos));
                    ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Sunken, Border3DSide.Bottom);
                    ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Raised, Border3DSide.Top);

                    // Undoes the horizontal narrowing and shrinks the frame vertically by b on
                    // each side, so the side bevels start below the top line and end above the
                    // bottom line.
                    r.X -= b - 1;
                    r.Width += 2 * b;
                    r.Y += b;
                    r.Height -= 2 * b;
                    ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Sunken, Border3DSide.Right);
                    ControlPaint.DrawBorder3D(e.Graphics, r, Border3DStyle.Raised, Border3DSide.Left);
                }

                if (bShowCaption)
                {
                    if (Text.Length > 0)
                    {
                        Rectangle rt = new Rectangle(7, 1, s.Width, s.Height);
                        // Example with Width 200 and a caption 50 wide: rechts gives
                        // X=200-7-50=143, zentriert gives (200-7-50)/2=71, and links keeps X=7.
                        switch (iCaptionAlignment)
                        {
                            case XPCaptionAlignment.rechts: rt.X = this.Width - rt.X - s.Width; break;
                            case XPCaptionAlignment.zentriert: rt.X = (this.Width - rt.X - s.Width) / 2; break;
                            default: break; // links
                        }
                        TextRenderer.DrawText(e.Graphics, " " + Text + " ", this.Font.SetBold(true), rt, this.ForeColor, this.BackColor);
                    }
                }
                break;
            case XPFameStyle.TaskpanePanel:
                Size s2 = new Size();
                if (bShowCaption)
                {
                    s2 = TextRenderer.MeasureText(e.Graphics, " " + Text + " ", this.Font.SetBold(true));
                }
                if (bShowCaption)
                {
                    Rectangle rt = new Rectangle(2, 1, s2.Width, s2.Height);
                    switch (iCaptionAlignment)
                    {
                        case XPCaptionAlignment.rechts: rt.X = this.Width - rt.X - s2.Width; break;
                        case XPCaptionAlignment.zentriert: rt.X = (this.Width - rt.X - s2.Width) / 2; break;
                        default: break; // links
                    }
                    TextRenderer.DrawText(e.Graphics, " " + Text + " ", this.Font.SetBold(true), rt, this.ForeColor, this.BackColor);
                }
                break;

            default: break;
        }
        // border color
        if(_border_color != Color.Transparent)
        {
          // Drawn after the style branch, so this border lies over the whole control rectangle
          // whatever the style.
          ControlPaint.DrawBorder(e.Graphics, new Rectangle(Point.Empty, this.Size), _border_color, ButtonBorderStyle.Solid);
        }
    }

    [
    Category("galvolin.ui"),
    DefaultValue(typeof(Color), "Transparent"),
    System.ComponentModel.Description( "setzt die Rahmenfarbe. Transparent ist Standard.")
    ]
    public Color BorderColor
    {      
        get
        {        
            return _border_color;      
        }      
        set
        {        
            _border_color = value;
            this.Invalidate();
        }    
    }

    protected override void OnResize(EventArgs e)
    {
        base.OnResize(e);
        switch (this.iStyle)
        {
            // The region has to follow the new size; otherwise clipping keeps the old outline.
            case XPFameStyle.TaskpanePanel: SetControlShape(0, 0, this.Width, this.Height, 4); break;
            default: SetControlShape(0, 0, this.Width, this.Height, 0); break;
        }
    }

    [
    Category("galvolin.ui"),
    DefaultValue(XPFameStyle.TaskpanePanel),
    System.ComponentModel.Description("setzt den Style")
    ]
    public XPFameStyle Style
    {
        get { return iStyle; }
        set
        {
            iStyle = value;
            switch (iStyle)
            {
                // TaskpanePanel and Taskpane also replace BackColor with the UIGlobalVars colors.
                // Taskpane leaves the current Region unchanged.
                case XPFameStyle.TaskpanePanel: SetControlShape(0, 0, this.Width, this.Height, 4); this.BackColor = UIGlobalVars.BGTaskPanePanel; break;
                case XPFameStyle.Taskpane: this.BackColor = UIGlobalVars.BGTaskPane; break;
                default: SetControlShape(0, 0, this.Width, this.Height, 0); break;
            }
            this.Refresh();
        }
    }

    [
    Category("galvolin.ui"),
    DefaultValue(XPCaptionAlignment.links),
    System.ComponentModel.Description("Ausrichtung des Textes")
    ]
    public XPCaptionAlignment CaptionAlignment
    {
        get { return iCaptionAlignment; }
        set
        {
            iCaptionAlignment = value;
            this.Refresh();
        }
    }

    private bool bShowCaption = true;

    [
    Category("galvolin.ui"),
    DefaultValue(true),
    System.ComponentModel.Description("Überschrift anzeigen")
    ]
    public bool ShowCaption
    {
        get { return bShowCaption; }
        set
        {
            // Either way the control repaints after the new value is stored.
            if (bShowCaption != value)
            {
                this.Refresh();
            }
            bShowCaption = value;
            this.Refresh();
        }
    }

    /// <summary>
    /// r=0 gives a plain rectangular region. Any other value gives a rounded-rectangle region from
    /// Win32API.CreateRoundRectRgn, with r used as both corner width and corner height.
    /// </summary>
    public void SetControlShape(int X, int Y, int width, int height, int r)
    {
        if (r == 0)
        {
            RectangleF rect = new RectangleF(X,Y,width,height);
            this.Region = new Region(rect);
        }
        else
    this.Region = System.Drawing.Region.FromHrgn(Win32API.CreateRoundRectRgn(X, Y, width, height, r, r));
    }
}
}
