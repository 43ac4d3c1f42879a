/*
 * Check box that is always drawn flat. It paints its own background, then passes the box, text and
 * state to staticFuncs.renderRadioCheckButton, and it adds room for the check marker and a text
 * gap when it auto-sizes. A private hover flag is set by mouse enter and key down and cleared by
 * mouse leave and key up. Each paint passes that flag to the renderer, together with Checked,
 * Style, CheckAlign, BoxTextSpacing and the border widths. Shift+F3 opens a diagnostic box with
 * the library version and the types of up to three parent containers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;

namespace galvolin.ui
{
  [
  System.Drawing.ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPCheckButtonCtl.bmp"),
  System.ComponentModel.Description("SELVOLIO NET CheckButton")
  ]
  public class XPCheckButton : CheckBox
  {
    private System.ComponentModel.IContainer components;

    public XPCheckButton()
    {
      base.FlatStyle = FlatStyle.Flat;
      InitializeComponent();

      Style = BoxStyle.Rect;
      _border_widths = new Padding(1, 1, 1, 1);

      InitializeComponent();
    }

    #region FlatAppearanceBorderWidths

    /// <summary>
    /// Border widths handed to the renderer on every paint; the constructor sets 1 on each side,
    /// which matches the DefaultValue on the property.
    /// </summary>
    Padding _border_widths;

    [
        DefaultValue(typeof(Padding), "1, 1, 1, 1")]
    public Padding FlatAppearanceBorderWidths
    {
      get { return _border_widths; }
      set { _border_widths = value; }
    }

    /// <summary>
    /// True while the pointer is over the control or a key is held down; read only by OnPaint.
    /// </summary>
    bool _mouse_hover;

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
    /// Hides the inherited FlatStyle from the property grid and from designer serialization. The
    /// getter always reports Flat and the setter discards the value, so OnPaint always takes its
    /// Flat branch.
    /// </summary>
    [
    DefaultValue("Flat"),
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
    Browsable(false)]
    public new FlatStyle FlatStyle
    {
      get
      {
        return System.Windows.Forms.FlatStyle.Flat;
      }
      set
      {
      }
    }

    #endregion

    // Base 20: width of check marker.
    public override Size GetPreferredSize(Size proposedSize)
    {
      // Worked example: the base returns 60x13 and BoxTextSpacing is 0. The spacing is raised to
      // 3, the width becomes 60+3+20=83, and the height becomes 16 because 13 is not above 14. A
      // base height of 17 would give 19.
      if (this.AutoSize)
      {
        var size = base.GetPreferredSize(proposedSize);
        // This writes the property itself, so after the first auto-size layout BoxTextSpacing
        // stays at 3 or more.
        if (BoxTextSpacing < 3)
        {
          BoxTextSpacing = 3;

        }
        size.Width = size.Width = size.Width + BoxTextSpacing + 20;
        if (size.Height > 14)
        {
          size.Height = size.Height + 2;

        }
        else
        {
          size.Height = 16;
        }
        return size;
      }
      else
        return base.GetPreferredSize(proposedSize);
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      // With Button appearance the base paints the full button face. Otherwise only the background
      // is painted and the renderer draws the rest on top.
      if (FlatStyle == FlatStyle.Flat)
      {
        if (Appearance == Appearance.Button)
        {
          base.OnPaint(e);
        }
        else
        {
          base.OnPaintBackground(e);
        }
        staticFuncs.renderRadioCheckButton(this, e, Appearance, FlatAppearanceBorderWidths, _mouse_hover,
                                           Checked, Style, CheckAlign, BoxTextSpacing);
      }
      else
      {
        base.OnPaint(e);
      }
    }

    protected override void OnKeyDown(KeyEventArgs e)
    {
      try
      {
      // A held key counts as hover, so the renderer shows the same highlight during a keyboard
      // press; OnKeyUp clears it again.
      _mouse_hover = true;
      if (e.KeyCode == Keys.F3 && e.Shift)
      {
        // The version comes from the file version info of the assembly in UIGlobalVars.mAssembly,
        // and each existing parent level adds one line.
        string sInfo = "ui-Version=" + FileVersionInfo.GetVersionInfo(UIGlobalVars.mAssembly.Location).ProductVersion;
        if (this.Parent != null)
        {
          sInfo = sInfo + "\nParent: " + this.Parent.GetType().FullName;
          if (this.Parent.Parent != null)
          {
            sInfo = sInfo + "\nParent2: " + this.Parent.Parent.GetType().FullName;
            if (this.Parent.Parent.Parent != null)
            {
              sInfo = sInfo + "\nParent3: " + this.Parent.Parent.Parent.GetType().FullName;
            }
          }
        }
        MessageBox.Show(this, sInfo, ".Net " + this.GetType().FullName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
      }
      // The try also covers base.OnKeyDown, so an exception thrown by a KeyDown handler is logged
      // through Logger.AppendEx and not rethrown.
      base.OnKeyDown(e);
      }
      catch (Exception _e)
      {

        Logger.AppendEx(_e);
      }
    }

    protected override void OnKeyUp(KeyEventArgs kevent)
    {
      _mouse_hover = false;
      base.OnKeyUp(kevent);
    }

    [
    DefaultValue(BoxStyle.Rect)]
    public BoxStyle Style { get; set; }

    [
    DefaultValue(0)]
    public int BoxTextSpacing { get; set; }


    /// <summary> 
    /// Bereinigen, alle verwendeten Ressourcen. 
    /// </summary> 
    /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param> 
    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Vom Komponenten-Designer generierter Code

    /// <summary> 
    /// Erforderliche Methode für die Designerunterstützung. 
    /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
    /// </summary> 
    private void InitializeComponent()
    {
            this.components = new System.ComponentModel.Container();
    }

    #endregion
  }
}
