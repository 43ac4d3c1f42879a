/*
 * A scrolling, focusable Panel that hosts exactly one FormularEditPage child and forwards almost
 * every property and call to it. On resize it centres that page horizontally. It relays the page's
 * VarChanged event to its own subscribers after writing the changed value back through the page.
 * It also provides focus lookup by variable name and passes mouse-wheel events from child fields
 * to its own scrolling. All form data lives in the page's RepData, so loading, reading, printing
 * and serialising go through m_fep.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using galvolin.ui.wdm;
using galvolin.ui;

namespace galvolin.ui.wdm
{
  [System.Drawing.ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.FormularEdit.bmp")]
  [System.ComponentModel.Description("SELVOLIO NET WDM FormularEdit")]
  public class FormularEdit : Panel
  {
    #region Moveframe based implementation,
    #region übergaberoutinen ebene
    /// <summary>
    /// CurrentPage
    /// </summary>   
    public int CurrentPage
    {
      set
      {
        // Keeps the page shown before the switch in oldCurrentPage, then lets the inner page
        // rebuild its controls for the new index. After that, focus is moved to this container.
        oldCurrentPage = m_fep.CurrentPage;
        m_fep.CurrentPage = value;
        this.Focus();
      }
      get
      {
        return m_fep.CurrentPage;
      }
    }

    /// <summary>
    /// Anzahl von Seiten
    /// </summary>
    public int Pages()
    {
      return m_fep.Pages();
    }

    public int Page()
    {
      return m_fep.Page();
    }

    public int VarCount(int PageIndex)
    {
      return m_fep.VarCount(PageIndex);
    }

    public string VarList(int PageIndex, int VarIndex)
    {
      return m_fep.VarList(PageIndex, VarIndex);
    }

    /// <summary>
    /// BackColorPage
    /// </summary>
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(typeof(Color), ("ControlLight"))]
    [System.ComponentModel.Description("Gibt zurück und legt fest, die Hintergrundfarbe der Seiten für den Bildschirm")]
    public Color BackColorPage
    {
      set
      {
        // Maps to the inner page's colour, not this panel's own, so the ControlDarkDark surround
        // set in the constructor stays unchanged.
        m_fep.BackColor = value;
      }
      get
      {
        return m_fep.BackColor;
      }
    }
    #endregion


    #region Locale Variablen / Property
    /// <summary>
    /// PrgKennzeichen
    /// </summary>   
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue("")]
    [System.ComponentModel.Description("Gibt zurück und legt fest, das PrgKennzeichen der aktuellen Seite")]
    public string PrgKennzeichen
    {
      set
      {
        m_fep.PrgKennzeichen = value;
      }
      get
      {
        return m_fep.PrgKennzeichen;
      }
    }

    // FormularTyp
    public int FormularTyp
    {
      set
      {
        m_fep.FormularTyp = value;
      }
      get
      {
        return m_fep.FormularTyp;
      }
    }
    /// <summary>
    /// FormularNr
    /// </summary>   
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(0)]
    [System.ComponentModel.Description("Gibt zurück und legt fest, die Nummer des Formulars / Briefkopfes")]
    public int FormularNr
    {
      set
      {
        m_fep.FormularNr = value;
      }
      get
      {
        return m_fep.FormularNr;
      }
    }

    /// <summary>
    /// Modus
    /// </summary>
    public enumModus Modus
    {
      set
      {
        m_fep.Modus = value;
      }
      get
      {
        return m_fep.Modus;
      }
    }


    /// <summary>
    /// SchreibSchutz
    /// </summary>
    public bool SchreibSchutz
    {
      set
      {
        m_fep.SchreibSchutz = value;
      }
      get
      {
        return m_fep.SchreibSchutz;
      }
    }

    /// <summary>
    /// FileName
    /// </summary>
    public string FileName
    {
      get
      {
        return m_fep.FileName;
      }
      set
      {
        m_fep.FileName = value;
      }
    }


    /// <summary>
    /// ClipOff
    /// </summary>
    public bool ClipOff
    {
      get
      {
        return m_fep.ClipOff;
      }
      set
      {
        m_fep.ClipOff = value;
      }
    }
    #endregion Locale Variablen / Property

    #region Events

    /// <summary>
    /// Carries a variable's name and text. Both this class and FormularEditPage raise their
    /// VarChanged events with it.
    /// </summary>
    public class VarChangedEventArgs : EventArgs
    {
      public string VarName;
      public string Text;
    }
    public delegate void VarChangedEvent(object sender, VarChangedEventArgs e);
    public event VarChangedEvent VarChanged;


    private void onVarChanged(object sender, VarChangedEventArgs e)
    {
      // The sender is the element itself, because FormularEditPage raises its event with repEle
      // rather than the control. The incoming e is ignored: the page fills e.Text before updating
      // the element, so it holds the previous text. Rebuilding the args from repEle gives
      // subscribers the new text instead.
      RepElemenetBaseClass repEle = (RepElemenetBaseClass)sender;
      VarChangedEventArgs vcea = new VarChangedEventArgs();
      vcea.VarName = repEle.VarName;
      vcea.Text = repEle.Text;
      // Writes the value back through the page, which also updates every other control whose
      // variable name matches, ignoring case.
      m_fep.Set_FeldVarValue(repEle.VarName, repEle.Text);
      if (VarChanged != null)
        this.VarChanged(repEle, vcea);
    }
    #endregion
    #endregion
    #region verwaltungsroutinen
    /// <summary>
    /// The only child control; SetCursorAufVar reaches it as Controls[0], so it must remain the
    /// first child.
    /// </summary>
    private FormularEditPage m_fep;
    private int oldCurrentPage;

    public FormularEdit()
    {
      this.SetStyle(ControlStyles.FixedHeight, true);
      this.SetStyle(ControlStyles.FixedWidth, true);
      // Selectable lets the panel itself take focus, which the CurrentPage setter relies on.
      this.SetStyle(ControlStyles.Selectable, true);
      // The page is far larger than a typical client area (about 827 by 1142 pixels in portrait
      // after scaling), so the container scrolls.
      this.AutoScroll = true;
      this.BackColor = SystemColors.ControlDarkDark;

      m_fep = new FormularEditPage();
      // The handler is attached before the page is added, so no change from the page is missed.
      m_fep.VarChanged += new FormularEdit.VarChangedEvent(onVarChanged);
      this.Controls.Add(m_fep);
      this.Resize += new EventHandler(formularEditResize);
    }

    protected void formularEditResize(object sender, EventArgs e)
    { 
      // Example: a ClientSize.Width of 1000 and a page width of 827 give Left = 86. When the
      // client area is narrower than the page, Left becomes negative.
      m_fep.Left = (ClientSize.Width - m_fep.Width) / 2;                              
    }

    public bool LoadWdmFrm(string PoolPath, string FileName)
    {
      return m_fep.LoadWdmFrm(PoolPath, FileName);
    }

    public bool LoadWdmFrm(string PoolPath, string FileName, int FormTyp)
    {
      // Sets the type through the property, which stores it in RepData, and also passes it to the
      // load itself.
      FormularTyp = FormTyp;
      return m_fep.LoadWdmFrm(PoolPath, FileName, FormTyp);
    }

    public string ToXml()
    {
      return m_fep.ToXml();
    }
    #endregion
    #region Variablen
    public void Set_FeldVarValue(string VarName, string Value)
    {
      m_fep.Set_FeldVarValue(VarName, Value);
    }

    public string Get_FeldVarValue(string VarName)
    {
      return m_fep.Get_FeldVarValue(VarName);
    }

    // true FeldVariable gefunden, false FeldVariable nicht gefunden

    public bool FeldVarExists(string VarName)
    {
      return m_fep.FeldVarExists(VarName);
    }

    // disable aus
    public void Set_DisableFeld(string VarName, bool Value)
    {
      m_fep.Set_DisableFeld(VarName, Value);
    }
    #endregion

    /// <summary>
    /// Returns 0 when it focuses a matching variable control and 1 when none is found. Unlike the
    /// page's own version, this one compares names case-sensitively and requires CanFocus rather
    /// than Enabled.
    /// </summary>
    public int SetCursorAufVar(string VarName)
    {
      foreach (Control ctrl in this.Controls[0].Controls)
      {
        if (ctrl.Tag != null)
        {
          RepElemenetBaseClass repElem = ((RepElemenetBaseClass)ctrl.Tag);
          if (((int)repElem.Type == (int)IEnumRepEInt.TypeVar)
            && (repElem.VarName == VarName)
            && (ctrl.CanFocus))
          {
            ctrl.Focus();
            return 0;
          }
        }
      }
      return 1;
    }
    // wird aus m_fep aufgerufen
    public void DoMouseWheel(MouseEventArgs e)
    {
      // Child field controls call this (RepElemCheckBox reaches it as Parent.Parent), so the wheel
      // scrolls this container even while a field has focus.
      this.OnMouseWheel(e);
    }

    public void Print(System.Drawing.Printing.PrintPageEventArgs e)
    {
      m_fep.Print(e);
    }

    public void Print()
    {
      m_fep.Print();
    }
    /// <summary>
    /// Getter für die die entsprechenden Controle
    /// die auf der Seite platziert sind. 
    /// 
    /// Um zB auf ein Editfeld zuzugreifen, muß die Klasse TextBox lissten sein, 
    /// da diese die Zugriffsfunktionen beretsstellt.
    /// </summary>
    /// <param name="VarName"></param>
    /// <returns></returns>
    public Control GetEditControl(string VarName)
    {
      return m_fep.GetEditControl(VarName);
    }

    #region Localdata
    public RepData GetRepData()
    {
      // Returns the RepData instance the page works on, so changes made through it affect the page
      // directly.
      return m_fep.GetRepData();
    }
    #endregion
  }
}
