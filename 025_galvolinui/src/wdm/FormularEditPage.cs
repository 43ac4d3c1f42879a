/*
 * A fixed-size panel that shows one page of a form stored in a RepData. OnPaint draws the page's
 * elements, and a WinForms control is layered on top for each variable element. Loading a file or
 * switching pages clears and rebuilds those controls in page units, then shrinks the panel and its
 * children by 0.39370078 (1/2.54), the same factor OnPaint applies, so the drawn page and the
 * controls line up. Edits flow from a control through elemTextChanged into its element, into
 * RepData and out as VarChanged. Set_FeldVarValue and Set_DisableFeld work the other way: they
 * update RepData first, then the matching controls.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace galvolin.ui.wdm
{
  public class FormularEditPage : Panel
  {
    #region Events FormularEditPage
    [System.ComponentModel.Category("galvolin.ui")]
    public delegate void SeiteDurchExEvent(object sender, SeiteDurchExEventArgs e);
    public class SeiteDurchExEventArgs : EventArgs
    {
      public int Richtung;
      public bool FocusBeibehalten;
    }

    // Event das eventuell angemeldete Handler aufruft
    [System.ComponentModel.Category("galvolin.ui")]
    // das Event
    public event FormularEdit.VarChangedEvent VarChanged;
    // eine der Varibalen im Formular hat sich geändert

    private void elemTextChanged(object sender, EventArgs e)
    {
      Control ctrl = (Control)sender;
      // Each variable control carries its element in Tag; this is set up when the controls are
      // built from RepElemList.
      RepElemenetBaseClass repEle = (RepElemenetBaseClass)ctrl.Tag;
      FormularEdit.VarChangedEventArgs vcea = new FormularEdit.VarChangedEventArgs();
      vcea.VarName = repEle.VarName;
      // The args capture the element's text before it is overwritten, so subscribers receive the
      // previous value here.
      vcea.Text = repEle.Text;
      repEle.Text = ctrl.Text;

      // Besides the element itself, the value is also written into RepData, so Get_FeldVarValue
      // and ToXml reflect the edit.
      dataEdit.Set_FeldVarValue(repEle.VarName, ctrl.Text);

      if (VarChanged != null)
        this.VarChanged(repEle, vcea);
    }
    #endregion

    #region local Varaibles FormularEditPage
    private string m_pool_path;
    // SELVOLIO Data file
    private RepData dataEdit;
    /// <summary>
    /// Stays false until the first successful load. Afterwards it tells the next load to undo the
    /// earlier 0.3937 shrink before adding controls in page units.
    /// </summary>
    private bool _allreadyscaled;
    #endregion

    #region Properties FormularEditPage
    /// <summary>
    /// PrgKennzeichen
    /// </summary>   
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue("")]
    [System.ComponentModel.Description("FIXME")]
    public string PrgKennzeichen
    {
      set
      {
        dataEdit.PrgKennzeichen = value;
      }
      get
      {
        return dataEdit.PrgKennzeichen;
      }
    }

    //FormularTyp
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(0)]
    [System.ComponentModel.Description("FIXME")]
    public int FormularTyp
    {
      set
      {
        dataEdit.FormularTyp = value;
      }
      get
      {
        return dataEdit.FormularTyp;
      }
    }

    /// <summary>
    /// FormularNr
    /// </summary>   
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(0)]
    [System.ComponentModel.Description("FIXME")]
    public int FormularNr
    {
      set
      {
        dataEdit.FormularNr = value;
      }
      get
      {
        return dataEdit.FormularNr;
      }
    }

    /// <summary>
    /// Modus
    /// </summary>
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(enumModus.DatenEingabe)]
    [System.ComponentModel.Description("FIXME")]
    public enumModus Modus
    {
      set
      {
        dataEdit.Modus = value;
      }
      get
      {
        return dataEdit.Modus;
      }
    }


    /// <summary>
    /// SchreibSchutz
    /// </summary>
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(false)]
    [System.ComponentModel.Description("FIXME")]
    public bool SchreibSchutz
    {
      set
      {
        dataEdit.SchreibSchutz = value;
      }
      get
      {
        return dataEdit.SchreibSchutz;
      }
    }
    /// <summary>
    /// FileName
    /// </summary>
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue("")]
    [System.ComponentModel.Description("FIXME")]
    public string FileName
    {
      get
      {
        return dataEdit.FileName;
      }
      set
      {
        dataEdit.FileName = value;
      }
    }

    /// <summary>
    /// ClipOff
    /// </summary>
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(false)]
    [System.ComponentModel.Description("FIXME")]
    public bool ClipOff
    {
      get
      {
        return dataEdit.ClipOff;
      }
      set
      {
        dataEdit.ClipOff = value;
      }
    }

    /// <summary>
    /// CurrentPage
    /// </summary>   
    [System.ComponentModel.Category("galvolin.ui")]
    [System.ComponentModel.DefaultValue(1)]
    [System.ComponentModel.Description("Gibt zurück und setzt die aktuelle Seite")]
    public int CurrentPage
    {
      set
      {
        // With no pages loaded, setting the page is ignored entirely and the existing controls
        // stay.
        if (dataEdit.Pages() > 0)
        {
          dataEdit.CurrentPage = value;
          this.SuspendLayout();
          // All variable controls of the old page are dropped before the new page's elements are
          // turned into controls.
          this.Controls.Clear();

          // Scaling up by 2.54 cancels the earlier 0.39370078 shrink (2.54 × 0.3937 ≈ 1),
          // returning the panel and its children to page units before the size is reset.
          this.Scale(new SizeF(2.54f, 2.54f));
          // Landscape swaps the 2100 by 2900 page-unit size, and it overrides whatever size the
          // scale-up produced.
          if (dataEdit.dataEditPage().Landscape)
          {
            Width = 2900;
            Height = 2100;
          }
          else
          {
            Width = 2100;
            Height = 2900;
          }


          // Only variable elements become controls; all other elements exist only in OnPaint's
          // drawing.
          foreach (RepElemenetBaseClass Elem in dataEdit.dataEditPage().RepElemList)
          {
            if ((int)Elem.Type == (int)IEnumRepEInt.TypeVar)
            {
              Control crl = ((RepElementVariable)Elem).ToControl();
              crl.TextChanged += new EventHandler(elemTextChanged);
              // Visibility follows the element's Enabled flag here. LoadWdmFrm does not set it, so
              // controls built there keep their default visibility.
              crl.Visible = Elem.Enabled;
              this.Controls.Add(crl);
              crl.BringToFront();
            }
          }
          // Example: 2100 by 2900 page units become about 827 by 1142 pixels, and each child's
          // position and size shrink by the same factor.
          this.Scale(new SizeF(0.39370078f, 0.39370078f));
          Refresh();
          this.ResumeLayout();
        }
      }
      get
      {
        // The getter reads the page index back from RepData rather than from any value stored in
        // this class.
        return dataEdit.Page();
      }
    }

    public int Pages()
    {
      return dataEdit.Pages();
    }

    public int Page()
    {
      return dataEdit.Page();
    }

    public int VarCount(int PageIndex)
    {
      return dataEdit.VarCount(PageIndex);
    }

    public string VarList(int PageIndex, int VarIndex)
    {
      return dataEdit.VarList(PageIndex, VarIndex);
    }
    #endregion

    #region verwaltungsroutinen

    public FormularEditPage()
    {
      this.DoubleBuffered = true;
      AutoSize = false;
      BackColor = SystemColors.ControlLight;
      // Starts at the unscaled portrait size in page units; the first load shrinks this without
      // scaling up first.
      Width = 2100;
      Height = 2900;
      dataEdit = new RepData();
    }
    protected override void OnPaint(PaintEventArgs e)
    {
      e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed;
      e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;

      // Until a form is loaded and has a current page, only the background is painted.
      if (dataEdit != null && dataEdit.dataEditPage() != null)
      {
        // This matches the 0.39370078 shrink applied to the controls, so elements drawn in page
        // units land under their controls. The transform is reset afterwards.
        e.Graphics.ScaleTransform(0.39370078f, 0.39370078f);
        dataEdit.dataEditPage().PaintOn(e.Graphics, true);
        e.Graphics.ResetTransform();
      }
    }

    public bool LoadWdmFrm(string PoolPath, string FileName)
    {
      // Loads with form type 0.
      return LoadWdmFrm(PoolPath, FileName, 0);
    }

    public bool LoadWdmFrm(string PoolPath, string FileName, int FormularTyp)
    {
      m_pool_path = PoolPath;
      this.SuspendLayout();
      // Old controls are removed before the load is attempted. On failure the page is left empty,
      // returns false, and _allreadyscaled is unchanged.
      this.Controls.Clear();

      if (dataEdit.LoadWdmFrm(PoolPath, FileName, FormularTyp))
      {
        // On every load after the first, the panel is first restored from pixels to page units.
        // Without this, the shrink would compound, for example 2100 becoming about 827 and then
        // about 326.
        if (_allreadyscaled == true)
          this.Scale(new SizeF(2.54f, 2.54f));

        foreach (RepElemenetBaseClass Elem in dataEdit.dataEditPage().RepElemList)
        {
          if ((int)Elem.Type == (int)IEnumRepEInt.TypeVar)
          {
            // Each control is built from its element's data. BringToFront moves it above the
            // controls added before it, so later elements end up on top.
            Control crl = ((RepElementVariable)Elem).ToControl();            
            crl.TextChanged += new EventHandler(elemTextChanged);                        
            this.Controls.Add(crl);
            // Das ist neu!
            crl.BringToFront();
          }
        }

        this.Scale(new SizeF(0.39370078f, 0.39370078f));
        // Marks the panel as shrunk, so the next load scales back up before rebuilding.
        _allreadyscaled = true;
        this.ResumeLayout();
      }
      else
      {
        this.ResumeLayout();
        return false;
      }
      return true;
    }

    public string ToXml()
    {
      return dataEdit.ToXml();
    }
    #endregion

    #region Variablen

    public void Set_FeldVarValue(string VarName, string Value)
    {
      // RepData is updated first. Then every control whose element name matches, ignoring case,
      // receives the text. Changing a control's Text can raise TextChanged, so elemTextChanged and
      // VarChanged may run for this update as well.
      dataEdit.Set_FeldVarValue(VarName, Value);

      foreach (Control Ctrl in Controls)
      {
        if (Ctrl.Tag != null && ((RepElemenetBaseData)Ctrl.Tag).VarName.ToLower() == VarName.ToLower())
          Ctrl.Text = Value;
      }
    }

    public string Get_FeldVarValue(string VarName)
    {
      return dataEdit.Get_FeldVarValue(VarName);
    }

    public bool FeldVarExists(string VarName)
    {
      return dataEdit.FeldVarExists(VarName);
    }

    public void Set_DisableFeld(string VarName, bool Value)
    {
      // A value of true hides the matching controls; false shows them again.
      dataEdit.Set_DisableFeld(VarName, Value);

      foreach (Control Ctrl in Controls)
      {
        if (Ctrl.Tag != null && ((RepElemenetBaseData)Ctrl.Tag).VarName.ToLower() == VarName.ToLower())
          Ctrl.Visible = !Value;
      }
    }
    #endregion

    /// <summary>
    /// Returns 0 after focusing the first enabled variable control whose name matches ignoring
    /// case, and 1 when there is none.
    /// </summary>
    public int SetCursorAufVar(string VarName)
    {
      foreach (Control ctrl in Controls)
      {
        if (ctrl.Tag != null)
        {
          RepElemenetBaseClass repElem = ((RepElemenetBaseClass)ctrl.Tag);
          if (((int)repElem.Type == (int)IEnumRepEInt.TypeVar) 
            && (repElem.VarName.ToLower() == VarName.ToLower())
            && (ctrl.Enabled))
          {
            ctrl.Focus();
            return 0;
          }
        }
      }
      return 1;
    }
    #region Print
    public void Print(System.Drawing.Printing.PrintPageEventArgs e)
    {
      dataEdit.Print(e,0);
    }

    public void Print()
    {
      dataEdit.Print();
    }
    #endregion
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
      // Looks the control up through the current page's element data in RepData, not through this
      // panel's Controls collection.
      return dataEdit.dataEditPage().GetEditControl(VarName);
    }

    #region Localdata
    public RepData GetRepData()
    {
      // Returns the live instance rather than a copy, so changes through it affect this page.
      return dataEdit;
    }
    #endregion
  }
}
