/*
 * A Windows Forms text box for entering a double amount followed by a unit, by default euros with
 * two decimals and thousands separators. Text changes, focus changes and property setters all go
 * through setText. It parses the typed text into the cached value, trims surplus decimals, clamps
 * the value to MinValue and MaxValue, then rewrites the box. While focused the box keeps the bare
 * typed text; once unfocused it shows the value formatted with the N or F pattern plus the unit.
 * OnGotFocus strips the unit for editing and OnKeyPress filters keys, while a non-empty
 * AllowThisChars switches everything to a plain character filter that leaves the value alone.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;


namespace galvolin.ui
{
	[DesignerCategory("galvolin.ui")]	
	[ToolboxBitmap(typeof(UIGlobalVars),"galvolin.ui.Resources.XPBetragCtl.bmp")]
  [Description("SELVOLIO NET CurrencyEdit")]
  public class XPBetrag : XPTextBox
  {
      /// <summary>
      /// Cached numeric value; the displayed text is derived from it when unfocused and parsed back
      /// into it on edits.
      /// </summary>
      private double _dblValue;
      private string _Einheit;
      /// <summary>
      /// Standard numeric format letter, "N" with group separators or "F" without; it is combined
      /// with _FormatPostFix, e.g. "N" + "03" gives "N03".
      /// </summary>
      private string _Format;
      /// <summary>
      /// Two-digit precision suffix for the format string; empty means the format's default
      /// precision.
      /// </summary>
      private string _FormatPostFix;
      private int _iNachkommastellen;
      private bool _bMitTausenderTrennzeichen;
      /// <summary>
      /// When non-empty, only these characters are kept and numeric parsing, clamping and
      /// formatting are skipped.
      /// </summary>
      private string _sAllowdChars;
      /// <summary>
      /// Together with _dbl_max_value this forms the clamping range; 0 for both means no range is
      /// enforced.
      /// </summary>
      private double _dbl_min_value;
      private double _dbl_max_value;
      /// <summary>
      /// Colour restored by setText when the value is not negative.
      /// </summary>
      private Color _forecolor_as_set_by_user;

      public XPBetrag()
      {
          initCtrl();
      }

      private void initCtrl()
      {
          this.SuspendLayout();
          this._dblValue = 0.0;
          this._Einheit = "€";
          this._Format = "N";
          this._FormatPostFix = "02";
          this._iNachkommastellen = 2;
          this._bMitTausenderTrennzeichen = true;
          this._sAllowdChars = "";
          this.TextAlign = HorizontalAlignment.Right;
          // Renders the initial 0.0 as text; false means the current text is not parsed back.
          this.setText(false);
          this.ResumeLayout();
      }

      #region Properties
      [Category("galvolin.ui"),
      DefaultValue("0.0"),
      Description("Gibt zurück und legt fest, den Zahlenwert.")]
      public double Value
      {
          get
          {
              return this._dblValue;
          }
          set
          {
              // Only a real change re-renders. While focused, setText writes back the current
              // typed text, so a new value shows only after focus leaves.
              if (value != this._dblValue)
              {
                  this._dblValue = value;

                  this.setText(false);
              }
          }
      }

      [Category("galvolin.ui"),
      DefaultValue("€"),
      Description("Gibt zurück und legt fest, die Einheit für die Anzeige.")]
      public string Einheit
      {
          get
          {
              return this._Einheit;
          }
          set
          {
              if (value != this._Einheit)
              {
                  this._Einheit = value;

                  this.setText(false);
              }
          }
      }

      [Category("galvolin.ui"),
      DefaultValue(2),
      Description("Gibt zurück und legt fest, ob Anzahl der Nachkommastellen für die Anzeige.")]
      public int AnzahlNachkommastellen
      {
          get
          {
              return this._iNachkommastellen;
          }
          set
          {
              if (value != this._iNachkommastellen)
              {
                  this._iNachkommastellen = value;

                  // A precision of 2 leaves the suffix empty, and the format's own default
                  // precision applies. Otherwise the precision is zero-padded, e.g. 3 becomes "03"
                  // and the pattern is "N03".
                  if (this._iNachkommastellen == 2 || this._iNachkommastellen > 16)
                  {
                      this._FormatPostFix = "";
                  }
                  else
                  {
                      this._FormatPostFix = this._iNachkommastellen.ToString("D2");
                  }

                  this.setText(false);
              }
          }
      }

      [Category("galvolin.ui"),
      DefaultValue(true),
      Description("Zeigt an oder legt fest, ob Tausender-Trennzeichen angezeigt werdensollen.")]
      public bool TausenderTrennzeichen
      {
          get
          {
              return this._bMitTausenderTrennzeichen;
          }
          set
          {
              if (value != this._bMitTausenderTrennzeichen)
              {
                  this._bMitTausenderTrennzeichen = value;
                  // Switching the letter keeps _FormatPostFix, so only grouping changes, e.g.
                  // "N02" becomes "F02".
                  if (this._bMitTausenderTrennzeichen)
                  {
                      this._Format = "N";
                  }
                  else
                  {
                      this._Format = "F";
                  }

                  this.setText(false);
              }
          }
      }

      [Category("galvolin.ui"),
      DefaultValue(""),
      Description("Gibt zurück und legt fest, welche Zeichen akzeptiert werden. Wenn gesetzt, werden Nachkommastellen, Tausendertrennzeichen und Einheit nicht beachtet. Und Value bleibt 0.0")]
      public string AllowThisChars
      {
          get
          {
              return this._sAllowdChars;
          }
          // The setter does not re-render; the filter takes effect with the next text change or
          // key press.
          set
          {
              this._sAllowdChars = value;
          }
      }

      #endregion Properties

      [DefaultValue(false)]
      public bool TextMayBeEmpty { get; set; }

      #region Overrides
      /// <summary>
      /// Removes the " unit" suffix before focusing so the user edits a bare number, then selects
      /// everything so typing replaces it.
      /// </summary>
      protected override void OnGotFocus(EventArgs e)
      {
          if (this.Text.Contains(" " + this.Einheit))
              this.Text = this.Text.Replace(" " + this.Einheit, string.Empty);
          base.OnGotFocus(e);
          this.SelectAll();
      }

      protected override void OnLostFocus(EventArgs e)
      {
          base.OnLostFocus(e);
          // Parses the edited text and, now unfocused, rewrites it as formatted value plus unit.
          this.setText(true);
      }

      /// <summary>
      /// Central sync routine. With bTextPossiblyChanged true it parses the text into _dblValue,
      /// otherwise it only re-renders from _dblValue. Writing base.Text here can raise TextChanged,
      /// which re-enters with true.
      /// </summary>
      private void setText(bool bTextPossiblyChanged)
      {
          this.SuspendLayout();
          string sText = base.Text;
          // Caret position saved so it can be put back after a corrected text is written.
          int icursor = this.SelectionStart;
          bool bTextCorrected = false;

          if (bTextPossiblyChanged && string.IsNullOrEmpty(sText))
          {
              this._dblValue = 0.0;
          }

          if (string.IsNullOrEmpty(this._sAllowdChars))
          {
              if (bTextPossiblyChanged)
              {
                  // Decimal count is measured after the comma, e.g. "12,345" gives position 2 and
                  // 3 decimals.
                  int iPosKomma = base.Text.IndexOf(",");
                  int iNachKommaAnzahl = 0;
                  if (iPosKomma >= 0)
                  {
                      iNachKommaAnzahl = sText.Length - iPosKomma - 1;
                  }

                  if (iPosKomma == 0)
                  {
                      sText = "0" + sText;
                      bTextCorrected = true;
                  }
                  // Cuts off surplus decimals; with 2 allowed, "12,345" becomes Substring(0, 5) =
                  // "12,34".
                  if (iNachKommaAnzahl > this._iNachkommastellen)
                  {
                      sText = sText.Substring(0, iPosKomma + this._iNachkommastellen + 1);
                      bTextCorrected = true;
                  }

                  // Empty text is parsed as "0" unless TextMayBeEmpty. Even when empty text is
                  // kept, both parses below fail and the value falls back to 0.0.
                  if (string.IsNullOrEmpty(sText) && !this.TextMayBeEmpty)
                  {
                      sText = "0";
                  }

                  try
                  {
                      this._dblValue = Double.Parse(sText);
                  }
                  catch
                  {
                      // The fallback strips the unit plus its separating space, as in text
                      // produced by the unfocused formatting, e.g. "12,50 €" loses 2 characters.
                      try
                      {
                          this._dblValue = Double.Parse(sText.Substring(0, sText.Length - this._Einheit.Length - 1));
                      }
                      catch
                      {
                          this._dblValue = 0.0;
                      }                    
                  }

                  // Min and max are swapped in place when given in the wrong order, so later
                  // clamping sees an ordered range.
                  if (this._dbl_min_value > this._dbl_max_value)
                  {
                      double x = this._dbl_max_value;
                      this._dbl_max_value = this._dbl_min_value;
                      this._dbl_min_value = x;
                  }
                  // The lower bound applies when MinValue is non-zero or negatives are not
                  // allowed. With min 0 and max 100, -5 clamps to 0.
                  if (this._dbl_min_value != 0.0 || !this.NegativeWerteErlaubt)
                  {
                      if (this._dblValue < this._dbl_min_value)
                          this._dblValue = this._dbl_min_value;
                  }
                  // A MaxValue of 0 means no upper bound.
                  if (this._dbl_max_value != 0.0 && this._dblValue > this._dbl_max_value)
                      this._dblValue = this._dbl_max_value;
              }


              // While focused the user's own text is kept, only possibly corrected, so formatting
              // does not fight the typing.
              if (this.Focused)
              {
                  base.Text = sText;

                      if(bTextCorrected)
                      {
                          try
                          {
                              // Writing Text moves the caret, so the saved position is restored;
                              // the setter may throw, and the error is ignored.
                              this.SelectionStart = icursor;
                          }
                          catch{}
                      }
              }
              else
              {
                  if (this._Einheit.Length > 0)
                  {
                      base.Text = this._dblValue.ToString(this._Format + this._FormatPostFix) + " " + this._Einheit;
                  }
                  else
                  {
                      base.Text = this._dblValue.ToString(this._Format + this._FormatPostFix);
                  }
              }
          }
          else
          {
              // Filter mode keeps each character found in AllowThisChars in order and drops the
              // rest; _dblValue is not updated.
              string s1 = "";
              for (int i = 0; i < sText.Length; i++)
              {
                  if(this._sAllowdChars.Contains(sText[i].ToString()))
                      s1 += sText[i].ToString();
              }
              base.Text = s1;
          }

          // Only when this is enabled does the colour change: red for negative values, the stored
          // colour otherwise.
          if (this.NegativeWerteInRot)
          {
              if (this._dblValue < 0.0)
              {
                  if (this._forecolor_as_set_by_user == Color.Red)
                      this.ForeColor = Color.Red;
                  else
                      this.ForeColor = Color.Red;
              }
              else
              {
                  this.ForeColor = this._forecolor_as_set_by_user;
              }
          }

          this.ResumeLayout();
      }

      protected override void OnTextChanged(EventArgs e)
      {
          // Any exception from parsing or re-rendering is swallowed so the TextChanged event is
          // still raised.
          try
          {
              this.setText(true);
          }
          catch
          {
          }

          base.OnTextChanged(e);
      }

      protected override void OnKeyPress(KeyPressEventArgs e)
      {
          if (string.IsNullOrEmpty(this._sAllowdChars))
          {
              // Numeric mode lets through digits, backspace (char 8), '.', ',', '-' and '+'; every
              // other key is swallowed.
              if (!char.IsNumber(e.KeyChar) && e.KeyChar != (char)8 && e.KeyChar != '.' && e.KeyChar != ',' && e.KeyChar != '-' && e.KeyChar != '+')
              {
                  e.Handled = true;
              }
              else if (e.KeyChar == ',')
              {
                  // A comma is refused when no decimals are allowed.
                  if (this._iNachkommastellen <= 0)
                  {
                      e.Handled = true;
                  }
                  else
                  {
                      // If a comma already exists, the caret jumps just past it instead of
                      // inserting a second one.
                      if (this.Text.Contains(","))
                      {
                          try
                          {
                              this.SelectionStart = this.Text.IndexOf(',') + 1;
                              e.Handled = true;
                          }
                          catch
                          {
                          }
                      }
                  }
              }
              else if (e.KeyChar == '-')
              {
                  // '-' is never inserted. It toggles a leading minus and shifts the caret by one
                  // to keep it on the same digit, provided negatives are allowed.
                  if (this.NegativeWerteErlaubt)
                  {
                      int cusor = this.SelectionStart;

                      if (this.Text.Length > 0 && this.Text[0] == '-')
                      {
                          this.Text = this.Text.Substring(1);

                          if (cusor > 0)
                          {
                              this.SelectionStart = cusor - 1;
                          }
                      }
                      else
                      {
                          this.Text = '-' + this.Text;

                          if (cusor > 0)
                          {
                              this.SelectionStart = cusor + 1;
                          }
                      }

                  }
                  e.Handled = true;
              }
              else if (e.KeyChar == '+')
              {
                  // '+' removes a leading minus if present and is itself never inserted.
                  int cusor = this.SelectionStart;
                  if (this.Text.Length > 0 && this.Text[0] == '-')
                  {
                      this.Text = this.Text.Substring(1);

                      if (cusor > 0)
                      {
                          this.SelectionStart = cusor - 1;
                      }
                  }

                  e.Handled = true;
              }
          }
          else 
          {
              // Filter mode accepts only listed characters plus backspace.
              if (!this._sAllowdChars.Contains(e.KeyChar.ToString()) && e.KeyChar != (char)8)
              {
                  e.Handled = true;
              }
          }

          base.OnKeyPress(e);
      }

      #endregion Overrides
      #region public Properties

      [Category("galvolin.ui"),
      DefaultValue(false),
      Description("Gibt zurück und legt fest, ob negative Werte in rot dargestellt werden.")]
      private bool NegativeWerteErlaubt
      {
          // Negatives are allowed when MinValue is below zero, or when no range is set because
          // both bounds are 0.
          get
          {
              return this._dbl_min_value < 0.0 || (this._dbl_min_value == this._dbl_max_value && this._dbl_max_value == 0.0);
          }
      }

      [Category("galvolin.ui"),
      DefaultValue(false),
      Description("Gibt zurück und legt fest, ob negative Werte in rot dargestellt werden.")]
      public bool NegativeWerteInRot { get; set; }


      [Category("galvolin.ui"),
      DefaultValue("0.0"),
      Description("Gibt zurück und legt fest, den Minimalwert (nur wenn Min oder Max ungleich 0 sind).")]
      public double MinValue
      {
          get
          {
              return this._dbl_min_value;
          }
          set
          {
              this._dbl_min_value = value;
          }
      }

      [Category("galvolin.ui"),
      DefaultValue("0.0"),
      Description("Gibt zurück und legt fest, den Maximalwert (nur wenn Min oder Max ungleich 0 sind).")]
      public double MaxValue
      {
          get
          {
              return this._dbl_max_value;
          }
          // No re-render happens here; the new bound applies at the next parse in setText.
          set
          {
              this._dbl_max_value = value;
          }
      }

      [Category("galvolin.ui"),
      DefaultValue(false),
      DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
      Description("Bitte nicht benutzen.")]
      public new bool NichtAutomatischSelektieren
      {
          get
          {
              return base.NichtAutomatischSelektieren;
          }
          // The assigned value is ignored and the base property is always set to false.
          set
          {
              base.NichtAutomatischSelektieren = false;
          }
      }

      #endregion public Properties
  }
}
