using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Drawing.Design;

using talrevik.central.Core;
using galvolin.ui.ComfoBtnEdit;

namespace galvolin.ui
{
    /// <summary>
	/// XPComfo ist die Combobox der SELVOLIO NET Unit.
	/// </summary>
	[DesignerCategory("galvolin.ui"), ToolboxBitmap(typeof(galvolin.ui.UIGlobalVars), "galvolin.ui.Resources.XPComboCtl.bmp"), Description("SELVOLIO NET ComboBox"), DefaultProperty("Text"), DefaultEvent("Click")]
    public partial class XPComfo : System.Windows.Forms.UserControl
    {
	    /// <summary>
	    /// Public delegate field rather than an event: owner-drawn items are forwarded to whatever
	    /// single handler is assigned here, and assigning replaces the previous one. When it is
	    /// null, nothing extra is drawn for the item.
	    /// </summary>
	    public System.Windows.Forms.DrawItemEventHandler DrawItem;

        #region ItemChangedHandler

	    /// <summary>
	    /// Carries the item whose check state changed when multi-select with checkboxes is active.
	    /// It is raised through ItemCheckedChanged with this control as the sender.
	    /// </summary>
	    public class ItemChangedEventArgs : EventArgs
	    {
	        public XPComfoItem Item;

	        public ItemChangedEventArgs(XPComfoItem item)
	        {
	            Item = item;
	        }
	    }

	    public delegate void XPComfoItemEvent(object sender, ItemChangedEventArgs eventArgs);

	    #endregion

        #region OnPaintBackground
        private Color _backColor = Color.Empty;

        /// <summary>
        /// Überschriebene Methode für eine andere Hintergrundfarbe.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);
            // Parent Hintergrundfarbe
            if (this.Parent != null)
            {
                _backColor = this.Parent.BackColor;
            }
            else
            {
                _backColor = SystemColors.Control;
            }

            // Repaints the whole client area in the parent's colour, so any gap the inner combo
            // box leaves at the edges or between the combo and the edit button blends into the
            // surrounding form. Without a parent it falls back to the system control colour.
            e.Graphics.FillRectangle(new SolidBrush(_backColor), ClientRectangle);
        }

        #endregion //OnPaintBackground

        #region Properties

        /// <summary>
        /// Gibt die AutoComplete-Zeichenfolge in der Auflistung zurück oder legt sie fest. Bei der Auflist um es handelt sich um die AutoCompleteStringCollection-Auflistung.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Localizable(true)]
        [Description("ComboBoxAutoCompleteCustomSourceDescr")]
        [Editor("System.Windows.Forms.Design.ListControlStringCollectionEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor))]
        [Browsable(true)]
        public AutoCompleteStringCollection AutoCompleteCustomSource
        {
            get { return xpComfoBase.AutoCompleteCustomSource; }
            set { xpComfoBase.AutoCompleteCustomSource = value; }
        }
        /// <summary>
        /// Gibt das Verhalten der automatischen Vervollständigung eines ComboBox-Steuerelements an.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        [Browsable(true)]
        [Description("ComboBoxAutoCompleteModeDescr")]
        [DefaultValue(AutoCompleteMode.None)]
        public AutoCompleteMode AutoCompleteMode
        {
            get { return xpComfoBase.AutoCompleteMode; }
            set { xpComfoBase.AutoCompleteMode = value; }
        }
        /// <summary>
        /// Gibt die Wortliste an, die verwendet wird, wenn das Steuerelement ist. Es handelt sich um einen AutoComplete Wert.
        /// </summary>
        [Description("ComboBoxAutoCompleteSourceDescr")]
        [Browsable(true)]
        [EditorBrowsable(EditorBrowsableState.Always), DefaultValue(AutoCompleteSource.None)]
        public AutoCompleteSource AutoCompleteSource
        {
            get { return xpComfoBase.AutoCompleteSource; }
            set { xpComfoBase.AutoCompleteSource = value; }
        }
        /// <summary>
        /// Gibt die Hintergrundfarbe der Combobox an. Dieser Hintergrund kann innerhalb eines UserControls bestimmt werden,
        /// außerhalb liegt die Farbe im schwarzen Bereich.
        /// </summary>
        [Category("Darstellung"), DefaultValue(typeof(Color), "Window")]
        public override Color BackColor
        {
            // Reads and writes the inner combo box's colour, not the user control's. The user
            // control's own background is painted from the parent colour in OnPaintBackground.
            get { return xpComfoBase.BackColor; }
            set { xpComfoBase.BackColor = value; }
        }

	    [DefaultValue(false), Category("galvolin.ui")]
        public bool MultiLine
        {
            get { return xpComfoBase.MultiLine; }
            set { xpComfoBase.MultiLine = value; }
        }

        /// <summary>
        /// Gibt das im Hintergrund des ComboBox-Steuerelements angezeigte Bild an.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never), Category("Darstellung"), DefaultValue(null)]
        public override Image BackgroundImage
        {
            get { return xpComfoBase.BackgroundImage; }
            set { xpComfoBase.BackgroundImage = value; }
        }
        /// <summary>
        /// Gibt das Bildlayout einer als Hintergrund angezeigten Grafik an.
        /// </summary>
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never), Category("Darstellung"), DefaultValue(ImageLayout.Tile)]
        public override ImageLayout BackgroundImageLayout
        {
            get { return xpComfoBase.BackgroundImageLayout; }
            set { xpComfoBase.BackgroundImageLayout = value; }
        }
        /// <summary>
        /// Ruft die Datenquelle für dieses Steuerelement ab oder legt sie fest.
        /// </summary>
        [RefreshProperties(System.ComponentModel.RefreshProperties.Repaint), Category("Daten"), Description("ListControlDataSourceDescr"), DefaultValue(null)]
        public object DataSource
        {
            get { return xpComfoBase.DataSource; }
            set { xpComfoBase.DataSource = value; }
        }
        /// <summary>
        /// Ruft den Zeichnungsmodus für die Combobox ab oder legt ihn fest.
        ///  
        /// </summary>
        [Category("Verhalten")]
        [RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)]
        [Description("ComboBoxDrawModeDescr")]
        [DefaultValue(DrawMode.OwnerDrawVariable)]
        [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DrawMode DrawMode
        {
            // The cast to ComboBox reaches the DrawMode of the base class. Owner-draw variable is
            // set at construction, and the inner box depends on it to draw columns, colours and
            // checkboxes.
            get { return ((ComboBox)xpComfoBase).DrawMode; }
			set { ((ComboBox)xpComfoBase).DrawMode = value; }
        }

        [Description("ComboBoxDropDownHeightDescr")]
        [Category("Verhalten"), DefaultValue(106)]
        [Browsable(true), EditorBrowsable(EditorBrowsableState.Always)]
        public int DropDownHeight
        {
            get { return xpComfoBase.DropDownHeight; }
            set { xpComfoBase.DropDownHeight = value; }
        }
        /// <summary>
        /// Ruft die Stilvariante der Combobox ab oder legt sie fest.
        /// </summary>
        [RefreshProperties(System.ComponentModel.RefreshProperties.Repaint)]
        [Description("ComboBoxStyleDescr")]
        [Category("Darstellung"), DefaultValue(ComboBoxStyle.DropDown)]
        public ComboBoxStyle DropDownStyle
        {
            get { return xpComfoBase.DropDownStyle; }
            set { xpComfoBase.DropDownStyle = value; }
        }
        /// <summary>
        /// Sets the width of the drop-down portion of a combo box.
        /// </summary>
        [Category("Verhalten")]
        [Description("ComboBoxDropDownWidthDescr")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public int DropDownWidth
        {
            get { return xpComfoBase.DropDownWidth; }
            set { xpComfoBase.DropDownWidth = value; }
        }
        /// <summary>
        /// Legt fest, ob die List sichtbar ist oder nicht, und gibt diese zurück.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        [Description("ComboBoxDroppedDownDescr")]
        public bool DroppedDown
        {
            get { return xpComfoBase.DroppedDown; }
            set { xpComfoBase.DroppedDown = value; }
        }

        /// <summary>
        /// Gibt die flache Stilvariante der Combobox an.
        /// </summary>
        [Localizable(true)]
        [Description("ComboBoxFlatStyleDescr")]
        [Category("Darstellung"), DefaultValue(FlatStyle.Flat)]
        public FlatStyle FlatStyle
        {
            get { return xpComfoBase.FlatStyle; }
            set { xpComfoBase.FlatStyle = value; }
        }

        /// <summary>
        /// Gibt an, ob das AutoCompleteClass-Steuerelement den Eingabefokus besitzt und gibt diesen zurück.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override bool Focused
        {
            get { return xpComfoBase.Focused; }
        }

        protected override void OnForeColorChanged(EventArgs e)
        {
            base.OnForeColorChanged(e);

            xpComfoBase.ForeColor = this.ForeColor;
        }

        /// <summary>
        /// Ruft einen Wert ab, der angibt, ob ein vollständiges Element in die Anzeige passen soll, oder ob die Größe des Steuerelements zulässig ist, einen Teil eines Elements anzuzeigen, oder legt diesen fest. 
        /// </summary>
        [Localizable(true)]
        [DefaultValue(true)]
        [Description("ComboBoxIntegralHeightDescr")]
        [Category("Verhalten")]
        public bool IntegralHeight
        {
            get { return xpComfoBase.IntegralHeight; }
            set { xpComfoBase.IntegralHeight = value; }
        }

        /// <summary>
        /// Ruft die Höhe eines Elements in der Combobox ab oder legt sie fest.
        /// </summary>
        [Category("Verhalten")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("ComboBoxItemHeightDescr")]
        [Localizable(true)]
        public int ItemHeight
        {
            get { return xpComfoBase.ItemHeight; }
            set { xpComfoBase.ItemHeight = value; }
        }

        /// <summary>
        /// Ruft die in der Combobox enthaltenen Items ab.
        /// </summary>
        [
            Editor("System.Windows.Forms.Design.ListControlStringCollectionEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(UITypeEditor)),
            Description("ComboBoxItemsDescr"),
            MergableProperty(false),
            DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
            Localizable(true),
            Category("Daten"),
            DefaultValue(null)
        ]
        public ComboBox.ObjectCollection Items
        {
            get { return xpComfoBase.Items; }
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Obsolete("Bitte bei Gelegenheit löschen, hat keine Funktion")]
        public bool FormattingEnabled { set { return; } get { return false; } }

        /// <summary>
        /// Ruft die maximale Anzahl von Items im unteren Teil der ComboBox ab oder legt sie fest.
        /// </summary>
        [Description("ComboBoxMaxDropDownItemsDescr")]
        [Category("Verhalten")]
        [DefaultValue(8)]
        [Localizable(true)]
        public int MaxDropDownItems
        {
            get { return xpComfoBase.MaxDropDownItems; }
            set { xpComfoBase.MaxDropDownItems = value; }
        }

		/// <summary>
		/// Bestimmt die maximale Größe eines UserControls.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	    public override System.Drawing.Size MaximumSize
	    {
		    // Size limits are passed to the inner box. The user control's own limits are set via
		    // base in xpComfoBase_SizeChanged, so the height is locked to the inner box.
		    get { return xpComfoBase.MaximumSize; }
		    set { xpComfoBase.MaximumSize = value; }
	    }

	    /// <summary>
        /// Ruft die maximale Länge der Eingabe in der Combobox in Zeichen ab oder legt sie fest. 
        /// </summary>
        [Category("Verhalten")]
        [Description("ComboBoxMaxLengthDescr")]
        [Localizable(true)]
        [DefaultValue(0)]
        public int MaxLength
        {
            get { return xpComfoBase.MaxLength; }
            set { xpComfoBase.MaxLength = value; }
        }

        /// <summary>
		/// Bestimmt die minimale Größe eines UserControls.
	    /// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
	    public override System.Drawing.Size MinimumSize
	    {
		    get { return xpComfoBase.MinimumSize; }
		    set { xpComfoBase.MinimumSize = value; } 
	    }

	    /// <summary>
	    /// Ruft das Auffüllen im Steuerelement ab oder legt es fest.
	    /// </summary>
	    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	    public System.Windows.Forms.Padding Padding
	    {
		    get { return xpComfoBase.Padding; }
		    set { xpComfoBase.Padding = value; }
	    }
        /// <summary>
        /// Ruft die bevorzugte Höhe eines Combobox-Steuerelements ab.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        [Description("ComboBoxPreferredHeightDescr")]
        public int PreferredHeight
        {
            get { return xpComfoBase.PreferredHeight; }
        }
        /// <summary>
        /// Ruft die aktuell ausgewählte oder eingegebene Entsprechung zur Zeichenfolge auf dem Steuerelement ab oder legt sie fest.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("ComboBoxSelectedIndexDescr")]
        public int SelectedIndex
        {
            get { return xpComfoBase.SelectedIndex; }
            set { xpComfoBase.SelectedIndex = value; }
        }
        /// <summary>
        /// Ruft den ausgewählten Item der ComboBox ab.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        [Description("ComboBoxSelectedItemDescr")]
        [Bindable(true)]
        public object SelectedItem
        {
            get
            {
                // Returns null whenever nothing is selected, including index -1 and any exception
                // thrown by the inner box, so callers never see a stale or failing item.
                try
                {
                    if (xpComfoBase.SelectedIndex >= 0)
                        return xpComfoBase.SelectedItem;
                    return null; 
                }
                catch
                {
                    return null;
                }
            }
            set { xpComfoBase.SelectedItem = value; }
        }
        /// <summary>
        /// Ruft eine Teilzeichenfolge des aktuell ausgewählten Items im Steuerelement ab oder legt diese fest.
        /// </summary>
        [Description("ComboBoxSelectedTextDescr")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public string SelectedText
        {
            get { return xpComfoBase.SelectedText; }
            set { xpComfoBase.SelectedText = value; }
        }
        /// <summary>
        /// Ruft die Anzahl der ausgewählten Zeichen im Textfeld des Steuerelements ab oder legt sie fest.
        /// </summary>
        [Description("ComboBoxSelectionLengthDescr")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public int SelectionLength
        {
            get { return xpComfoBase.SelectionLength; }
            set { xpComfoBase.SelectionLength = value; }
        }
        /// <summary>
        /// Ruft den Startwert des Textes im Textfeld des Steuerelements ab oder legt diesen fest.
        /// </summary>
        [Description("ComboBoxSelectionStartDescr")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Browsable(false)]
        public int SelectionStart
        {
            get
            {
                return xpComfoBase.SelectionStart;
            }
            set
            {
                xpComfoBase.SelectionStart = value;
            }
        }
        /// <summary>
        /// Gibt an, ob die Items in der Combobox sortiert sind, und gibt diese zurück.
        /// </summary>
        [DefaultValue(false)]
        [Category("Verhalten")]
        [Description("ComboBoxSortedDescr")]
        public bool Sorted
        {
            get { return xpComfoBase.Sorted; }
            set { xpComfoBase.Sorted = value; }
        }
        /// <summary>
        /// Gibt den Text im Textfeld der Combobox an.
        /// </summary>
        [Localizable(true)]
        [Bindable(true)]
        public override string Text
        {
            get { return xpComfoBase.Text; }
            set { xpComfoBase.Text = value; }
        }

        /// <summary>
        /// Gibt die Form des Farbindizators zurück oder legt diese fest.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(ComfoBoxColorShape.Rectangle)]
        [Category("galvolin.ui")]
        public ComfoBoxColorShape ColorShape
        {
            get { return xpComfoBase.ColorShape; }
            set { xpComfoBase.ColorShape = value; }
        }

        /// <summary>
        /// Gibt an, ob die Bilder nicht skaliert werden sollen.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool DoNotScalImages
        {
            get { return xpComfoBase.DoNotScalImages; }
            set { xpComfoBase.DoNotScalImages = value; }
        }

        /// <summary>
        /// Ereignis wird ausgelöst, nachdem das Dropdown-Fenster des Steuerelements geschlossen wurde.
        /// </summary>
        [Description("ComboBoxOnDropDownClosedDescr")]
        [Category("Verhalten")]
        public event System.EventHandler DropDownClosed;

        #endregion //Properties

        #region Methods

        /// <summary>
        /// Unterbindet das Neuzeichnen des Steuerelements, bis EndUpdate aufgerufen wird.
        /// </summary>
        public void BeginUpdate()
        {
            xpComfoBase.BeginUpdate();
        }
        /// <summary>
        /// Beendet die Anzeigeoptimierungen des Steuerelements. 
        /// </summary>
        public void EndUpdate()
        {
            xpComfoBase.EndUpdate();
        }
        /// <summary>
        /// Gibt den Index des ersten Items zurück, der mit der angegebenen Zeichenfolge beginnt.
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public int FindString(string s)
        {
            return xpComfoBase.FindString(s); 
        }
        /// <summary>
        /// Gibt den Index des ersten Items zurück, der mit der angegebenen Zeichenfolge beginnt. Die Suche wird am angegebenen Index gestartet.
        /// </summary>
        /// <param name="s"></param>
        /// <param name="startIndex"></param>
        /// <returns></returns>
        public int FindString(string s, int startIndex) { return xpComfoBase.FindString(s, startIndex); }
        /// <summary>
        /// Sucht ein Item, dem der angegebenen Zeichenfolge vollständig entspricht, und gibt den Index des Items zurück. 
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public int FindStringExact(string s) { return xpComfoBase.FindStringExact(s); }
        /// <summary>
        /// Sucht ein Item, dem der angegebenen Zeichenfolge vollständig entspricht, und gibt den Index des Items zurück. Suche beginnt am angegebenen Index.
        /// </summary>
        /// <param name="s"></param>
        /// <param name="startIndex"></param>
        /// <returns></returns>
        public int FindStringExact(string s, int startIndex) { return xpComfoBase.FindStringExact(s, startIndex); }
        /// <summary>
        /// Gibt die Höhe des Items zurück.
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public int GetItemHeight(int index) { return xpComfoBase.GetItemHeight(index); }
        /// <summary>
        /// Löscht die im Textfeld des Steuerelements eingegebene Zeichenfolge und gibt denselben Effekt wie die Set-Methode für die Text-Eigenschaft auf eine leere Zeichenfolge ("") zurück.
        /// </summary>
        public override void ResetText() { xpComfoBase.ResetText(); }
        /// <summary>
        /// Wählt einen Bereich von Zeichen aus dem Text in der Combobox aus. Der ausgewählte Bereich beginnt beim angegebenen Zeichen, und die nachfolgenden Zeichen sind, bis zur angegebenen Länge einbezogen.
        /// </summary>
        /// <param name="start"></param>
        /// <param name="length"></param>
        public void Select(int start, int length) { xpComfoBase.Select(start, length); }
        /// <summary>
        /// Wählt den gesamten Text im Textfeld des Steuerelements aus.
        /// </summary>
        public void SelectAll() { xpComfoBase.SelectAll(); }
        public override string ToString() { return xpComfoBase.ToString(); }

        #endregion //Methods

#pragma warning disable 67
	    /// <summary>
	    /// Gibt die Farbe des Rahmens an.
	    /// </summary>
	    [Category("Darstellung"), DefaultValue(typeof(Color), "0x494949")]
	    public System.Drawing.Color BorderColor
	    {
		    get { return xpComfoBase.BorderColor; }
		    set { xpComfoBase.BorderColor = value; }
	    }
	    [Category("Darstellung"), DefaultValue(BorderStyle.FixedSingle)]
	    public System.Windows.Forms.BorderStyle BorderStyle
	    {
		    get { return xpComfoBase.BorderStyle; }
		    set { xpComfoBase.BorderStyle = value; } 
	    }
	    [Category("Darstellung")]
	    public override System.Drawing.Font Font
	    {
		    get { return base.Font; }
		    set
		    {
			    // The font is set on both this control and the inner box. The inner box's
			    // FontChanged handler then resizes this control's height to match.
			    base.Font = value;
			    xpComfoBase.Font = value;
		    } 
	    }

	    [Browsable(true), Category("galvolin.ui")]
	    public event XPComfoItemEvent ItemCheckedChanged;
#pragma warning restore 67


        #region Events
        private void xpComfoBase_FontChanged(object sender, EventArgs e)
        {
            // Keeps the user control exactly as tall as the inner combo box, whose height follows
            // its font.
            if(this != null && xpComfoBase != null)
                this.Height = xpComfoBase.Height;
        }

        private void xpComfoBase_SizeChanged(object sender, EventArgs e)
        {
            // Whenever the inner box changes height, this control's minimum and maximum size are
            // pinned to that height, with widths of 40 to 2048. The effect is that only the width
            // can be resized from outside. For example, an inner height of 21 gives a minimum of
            // 40x21 and a maximum of 2048x21.
            if (this != null && xpComfoBase != null && this.Height != (xpComfoBase.Height))
            {
                base.MinimumSize = new System.Drawing.Size(40, (xpComfoBase.Height));
                base.MaximumSize = new System.Drawing.Size(2048, (xpComfoBase.Height));
                this.Height = xpComfoBase.Height;
            }
        }

        private void xpComfoBase_SelectedIndexChanged(object sender, EventArgs e)
        {
            // SelectedIndexChanged is re-raised with this control as the sender. TextChanged below
            // passes on the inner box as the sender.
            EventHelper.FireAndForgetEvent(SelectedIndexChanged, this, e);
        }

        private void xpComfoBase_TextChanged(object sender, EventArgs e)
        {
            EventHelper.FireAndForgetEvent(TextChanged, sender, e);
        }

        private void xpComfoBase_ItemCheckedChanged(object sender, XPComfoItem item)
        {
            EventHelper.FireAndForgetEvent(ItemCheckedChanged, this, new ItemChangedEventArgs(item));
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            // Workaround-Positionierung der Maskenauswahl, da die Combobox die Größe nur verändert, wenn Instanz vorhanden
            if (xpComfoBase != null)
            {
                // While the edit button is visible, the combo box ends one pixel left of the
                // button. For example, with a width of 152 and a 22-pixel button at Left 130, the
                // combo box is 129 wide. Otherwise the combo box takes the full width.
                if (btnMaskEdit.Visible)
                {
                    if (xpComfoBase.Width + 1 != btnMaskEdit.Left)
                    {
                        xpComfoBase.Width = btnMaskEdit.Left - 1;
                    }
                }
                else if (xpComfoBase.Width != this.Width)
                {
                    xpComfoBase.Width = this.Width;
                }
            }

            // This check runs outside the null test above, so it assumes xpComfoBase already
            // exists by the time a resize occurs.
            if (this.Height != xpComfoBase.Height)
                this.Height = xpComfoBase.Height;

            // Button-Edit anpassen
            btnMaskEdit.Top = -1;
            if (btnMaskEdit.Height != (xpComfoBase.Height + 2))
                btnMaskEdit.Height = (xpComfoBase.Height + 2);

        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // The edit button is kept flush against the right edge after every layout pass.
            if (this.Width != btnMaskEdit.Left + btnMaskEdit.Width)
                btnMaskEdit.Left = this.Width - btnMaskEdit.Width;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                // Shift+F3 shows a diagnostic popup with the mask or file name, the
                // digit-selection flag, the column count, the item count, the pool path and the
                // assembly's product version. Any exception, from this code or from base handling,
                // is swallowed.
                if (e.KeyCode == Keys.F3 && e.Shift)
                {
                    bool bZifferwahl;
                    int iCols;
                    bZifferwahl = xpComfoBase._withNumSelect;
                    iCols = xpComfoBase._iCols;

                    string sMsg = "Maske=" + xpComfoBase._sEnum + xpComfoBase._sFilename + "\n";
                    sMsg += "Ziffernwahl=" + bZifferwahl.ToString() + "\n";
                    // The custom format string embeds the label, so for example 3 columns is shown
                    // as "Cols=3".
                    sMsg += iCols.ToString("Cols=0") + "\n";
                    sMsg += Items.Count.ToString("Count=0") + "\n" + RA.PoolPath;

                    sMsg += "\nui-Version=" + System.Diagnostics.FileVersionInfo.GetVersionInfo(UIGlobalVars.mAssembly.Location).ProductVersion;

                    MessageBox.Show(this, sMsg, ".Net XPComfo", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    base.OnKeyDown(e);
                }
                else
                {
                    base.OnKeyDown(e);
                }
            }
            catch
            {
            }
        }

        #endregion// Events

        #region custom properties

        /// <summary>
        /// Gibt die Maske an.
        /// </summary>
        [Browsable(true), DefaultValue(galvolin.common.contracts.XPMasken.Nichts), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, welche Maske benutzt wird.")]
        public galvolin.common.contracts.XPMasken Maske
        {
            get { return xpComfoBase.Maske; }
            set
            {
                xpComfoBase.Maske = value;
                // The edit button is shown only when a mask is set and editing is not disabled.
                // The combo box width is then adjusted to match, using the same one-pixel gap rule
                // as OnResize.
                btnMaskEdit.Visible = (value != galvolin.common.contracts.XPMasken.Nichts && !xpComfoBase._noEdit);
                if (btnMaskEdit.Visible)
                {
                    xpComfoBase.Width = btnMaskEdit.Left - 1;
                }
                else
                {
                    xpComfoBase.Width = this.Width;
                }
            }
        }

        /// <summary>
        /// Gibt den Text des ersten Eintrages 'Alle' an.
        /// </summary>
        [Browsable(true), DefaultValue("Alle"), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, den Text für den ersten Eintrag 'Alle'.")]
        public string ErsterEintragAlleText
        {
            get { return xpComfoBase.ErsterEintragAlleText; }
            set { xpComfoBase.ErsterEintragAlleText = value; }
        }

        /// <summary>
        /// Gibt an, ob der erste Eintrag 'Alle' ist.
        /// </summary>
        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, ob der erste Eintrag 'Alle' ist.")]
        public bool ErsterEintragAlle
        {
            get { return xpComfoBase.ErsterEintragAlle; }
            set { xpComfoBase.ErsterEintragAlle = value; }
        }

        /// <summary>
        /// Gibt an, ob der erste Eintrag leer ist.
        /// </summary>
        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, ob der erste Eintrag leer ist.")]
        public bool ErsterEintragLeer
        {
            get { return xpComfoBase.ErsterEintragLeer; }
            set { xpComfoBase.ErsterEintragLeer = value; }
        }

        /// <summary>
        /// Gibt an, ob man auch Mehrfachauswahl machen kann (mit Checkboxen).
        /// </summary>
        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, ob Mehrfachauswahl mit Checkboxen benutzt wird.")]
        public bool MultiSelect
        {
            get { return xpComfoBase.MultiSelect; }
            set { xpComfoBase.MultiSelect = value; }
        }

        /// <summary>
        /// Legt fest, ob Ziffernwahl benutzt wird.
        /// </summary>
        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, ob Ziffernwahl benutzt wird.")]
        public bool Ziffernwahl
        {
            get { return xpComfoBase.Ziffernwahl; }
            set { xpComfoBase.Ziffernwahl = value; }
        }

        /// <summary>
        /// Legt fest, ob und welcher Filter angewendet wird.
        /// </summary>
        [Browsable(true), DefaultValue(ComfoBoxFilterType.None), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, welcher Filter angewendet wird.")]
        public ComfoBoxFilterType FilterType
        {
            get { return xpComfoBase.FilterType; }
            set { xpComfoBase.FilterType = value; }
        }

        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, .")]
        public bool UseOnlyFirstCol
        {
            get { return xpComfoBase.UseOnlyFirstCol; }
            set { xpComfoBase.UseOnlyFirstCol = value; }
        }

        /// <summary>
        /// Hier kann die Ganze Maske + Daten übernommen werden.
        /// </summary>
        [Browsable(false), DefaultValue(""), Category("galvolin.ui")]
        public string MaskenDaten
        {
            get { return xpComfoBase.getMaskenDaten(); }
            set
            {
                // Taking over custom mask data forces the general mask, re-enables editing and
                // always shows the edit button.
                xpComfoBase.MaskenDaten = value;
                xpComfoBase._noEdit = false;
                xpComfoBase.Maske = galvolin.common.contracts.XPMasken.IZ_XPC_GENERELL;
                btnMaskEdit.Visible = true;
                xpComfoBase.Width = btnMaskEdit.Left - 1;
            }
        }
        #endregion // custom properties

        #region custom methods

        public int Add(object value)
        {
            return xpComfoBase.Add(value);
        }

        public void Add(object[] values)
        {
            xpComfoBase.Add(values);
        }

        public void Insert(int index, object value)
        {
            xpComfoBase.Insert(index, value);
        }

        /// <summary>
        /// Sucht ersten Eintrag in der Comboboxen der mit Sstr beginnt. StartSuchIndex bestimmt, von wo aus gesucht werden soll.
        /// </summary>
        /// <param name="iStartIndex"></param>
        /// <param name="sSearchString"></param>
        /// <returns></returns>
        public int FindString(int iStartIndex, string sSearchString)
        {
            return xpComfoBase.FindString(iStartIndex, sSearchString, 0);
        }
        /// <summary>
        /// Sucht ersten Eintrag in der Comboboxen der mit Sstr beginnt. StartSuchIndex bestimmt, von wo aus gesucht werden soll.
        /// </summary>
        /// <param name="iStartIndex"></param>
        /// <param name="sSearchString"></param>
        /// <returns></returns>
        public int FindStringCol(int iStartIndex, string sSearchString, int iCol)
        {
            return xpComfoBase.FindStringCol(iStartIndex, sSearchString, 0, iCol);
        }

        /// <summary>
        /// Triebt das Event um vom Parent eine Auswahl durchzuführen.
        /// Bitte Parameter vor dem Event setzen (entsprechend)
        /// </summary>
        [Browsable(true), Category("galvolin.ui")]
        public event EventEditClick EditClick;
        public delegate void EventEditClick(object sender, EditClickEventArgs e);

        /// <summary>
        /// Treibt das Event wenn das laden / laden + edit ausgeführt wurde.
        /// </summary>
        [Browsable(true), Category("galvolin.ui")]
        public event System.EventHandler Loaded;

        [Browsable(true), Category("galvolin.ui")]
        public event System.EventHandler EditCanceled;

        /// <summary>
        /// Bei Signal Wurde ich geändert
        /// </summary>
        [Browsable(true), Category("galvolin.ui")]
        public event System.EventHandler SelectedIndexChanged;

        [Browsable(true), Category("galvolin.ui")]
        public event System.EventHandler TextChanged;

        /// <summary>
        /// Gibt ein bool zurück, ob die ListBox offen ist oder nicht.
        /// </summary>
        [Browsable(false), Category("galvolin.ui")]
        [Obsolete("Veraltet. Benutzen Sie DroppedDown.")]
        private bool ListBoxIsOpen
        {
            get { return xpComfoBase.DroppedDown; }
            set { xpComfoBase.DroppedDown = value; }
        }

        /// <summary>
        /// Für Rückwärtskompatibilität. Sonst so wenig wie möglich benutzen.
        /// </summary>
        /// <param name="Item"></param>
        /// <returns></returns>
        [Browsable(false), Obsolete("Veraltet, bitte benutzen Sie in Zukunft die Add Methode.")]
        public int AddItem(string Item)
        {
            return this.Add(Item);
        }
        
        /// <summary>
        /// Für Rückwärtskompatibilität. Sonst so wenig wie möglich benutzen. Achtung: die Parameter sind vertauscht.
        /// </summary>
        /// <param name="Item"></param>
        /// <param name="iIndex"></param>
        /// <returns></returns>
        [Browsable(false), Obsolete("Veraltet, bitte benutzen Sie in Zukunft die Insert Methode. Achtung: die Parameter sind vertauscht.")]
        public int AddItemEx(string Item, int iIndex)
        {
            // The argument order is reversed compared to Insert. The method returns the index it
            // was given, not the position the item actually ended up at.
            this.Insert(iIndex, Item);
            return iIndex;
        }

        /// <summary>
        /// Gibt den vollständigen Pfad zu der Datei, auf die sich das Item mit dem angegeben ItemIndex bezieht, zurück.
        /// Funktioniert nur wenn die Operation Set_foundfile aufgerufen wurde, sonst wird ein leerer string zurück gegeben.
        /// </summary>
        [Browsable(true), Category("galvolin.ui"), Description("Git den vollständigen Pfad zu der Datei, auf die sich das Item mit dem angegeben ItemIndex bezieht, zurück.")]
        public string GetItemFilePath(int iIndex)
        {
            return xpComfoBase.GetItemFilePath(iIndex);
        }

        /// <summary>
        /// Gibt die vom User ausgewählten Items der ComboBox zurück. Gibt leere lite zurück wenn die Funktion
        /// auf einer nicht ausgewählten XPComfo aufgerufen wird.
        /// </summary>
        /// <returns>gecheckte Items</returns>
        [Browsable(true), Category("galvolin.ui")]
        public List<XPComfoItem> GetCheckedItems()
        {
            return xpComfoBase.GetCheckedItems(false);
        }

        [Browsable(true), Category("galvolin.ui")]
        public void SetMaske(galvolin.common.contracts.XPMasken xpmValue)
        {
            xpComfoBase.Maske = xpmValue;
        }

        [Browsable(true), Category("galvolin.ui")]
        public void SetMaske(int iValue)
        {
            xpComfoBase.Maske = (galvolin.common.contracts.XPMasken)iValue;
        }

        [Browsable(true), Category("galvolin.ui")]
        public int AfterEditFindOldEntryInColNr { get; set; }

        [Browsable(true), Category("galvolin.ui")]
        public void ShowEditDlg(bool activeUserMayDoThat)
        {
            try
            {
                EditClickEventArgs e = new EditClickEventArgs();
                // Subscribers to EditClick are given the first chance. If they set bUserEdit, the
                // built-in dialog is skipped entirely. The dialog only opens when a mask is set
                // (_maske > 0).
                EventHelper.FireEvent(EditClick, this, e);
                if (!e.bUserEdit)
                {
                    xpComfoBase.calculateDropDownWidth(true);
                    frmComfoEdit dlg = new frmComfoEdit(activeUserMayDoThat);
                    if (xpComfoBase._maske > 0)
                    {
                        // The dialog edits a copy of the list, so cancelling leaves the live items
                        // untouched.
                        XPComfoBase source = new XPComfoBase();
                        source.CopyFrom(xpComfoBase);
                        dlg._comfo = source;
                        // The synthetic first entries are removed before editing. A blank first
                        // entry is removed if one is configured. An "all" entry is removed only if
                        // its text equals ErsterEintragAlleText, so these placeholders never
                        // become stored list data.
                        if (ErsterEintragLeer && dlg._comfo.Items.Count > 0 && String.IsNullOrEmpty(dlg._comfo.Items[0].ToString()))
                        {
                            dlg._comfo.Items.RemoveAt(0);
                        }
                        if (ErsterEintragAlle && dlg._comfo.Items.Count > 0 && !String.IsNullOrEmpty(dlg._comfo.Items[0].ToString()) && dlg._comfo.Items[0].ToString() == ErsterEintragAlleText)
                        {
                            dlg._comfo.Items.RemoveAt(0);
                        }
                        string oldString = null;
                        try
                        {
                            if (xpComfoBase.SelectedItem != null && AfterEditFindOldEntryInColNr > 0)
                            {
                                // AfterEditFindOldEntryInColNr is 1-based, and columns are
                                // tab-separated in the item text. For example, with a value of 2
                                // and the text "A\tB\tC", the remembered value is "B". An
                                // out-of-range column or a non-XPComfoItem selection is ignored.
                                oldString =((XPComfoItem) (xpComfoBase.SelectedItem)).Text.Split('\t')[AfterEditFindOldEntryInColNr - 1];
                            }
                        }
                        catch
                        {
                        }

                        System.Windows.Forms.DialogResult dr = dlg.ShowDialog(this.Parent); 

                        if (dr == System.Windows.Forms.DialogResult.OK)
                        {
							// Wenn eine Maske gesetzt ist, wird sie neu geladen, damit die Data Source auch neu geladen wird.
							// Bei nutzerdefinierten Daten werden die bearbeiteten Daten übernommen.
                            if (xpComfoBase._maske != galvolin.common.contracts.XPMasken.IZ_XPC_GENERELL)
                            {
                                // For predefined masks, reloading also reloads the data source.
                                // After the reload, the previously remembered value is searched
                                // for in the same column, converted to a 0-based index, to restore
                                // the selection. A result of -1 clears it.
                                xpComfoBase.reloadMaske();
                                if (!String.IsNullOrEmpty(oldString) && AfterEditFindOldEntryInColNr > 0)
                                {
                                    SelectedIndex  = FindStringCol(0, oldString, AfterEditFindOldEntryInColNr - 1);
                                }
                            }
                            else
                            {
                                // For general or custom data, the edited copy is taken over
                                // directly and the default selection is applied.
                                xpComfoBase.CopyFrom(source);
                                xpComfoBase.setDefaultSelection(true);
                            }

                            EventHelper.FireEvent(Loaded, this, new EventArgs());
                        }
                        else
                        {
                            EventHelper.FireAndForgetEvent(EditCanceled, this, new EventArgs());
                        }
                    }
                }
            }
            catch
            {

            }

            // Runs on every path, including when the dialog is skipped, cancelled or fails, so the
            // first-entry setting is always reapplied afterwards.
            xpComfoBase.SetFirstItem();
        }

        private void btnMaskEdit_Click(object sender, EventArgs e)
        {
            ShowEditDlg(RA.ActiveUserMayDoThat());
        }

        #endregion // custom methods

        [DefaultValue(false)]
        public bool AutoSizeFont
        {
            get
            {
                return xpComfoBase.AutoSizeFont;
            }
            set
            {
                xpComfoBase.AutoSizeFont = value;
                // Font auto-sizing and the control's AutoSize exclude each other.
                AutoSize = !value;
            }
        }

        [Browsable(false), Category("galvolin.ui"), Description("Legt fest, ob der Bearbeiten Knopf sichtbar ist."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool ShowEditButton
        {
            set { btnMaskEdit.Visible = value; }
        }

        private void xpComfoBase_DropDown(object sender, EventArgs e)
        {
            // Capturing the mouse while the list is open routes clicks outside it here. MouseDown
            // then closes the list when the click did not come from the inner box.
            Capture = true;
        }

        private void xpComfoBase_DropDownClosed(object sender, EventArgs e)
        {
            Capture = false;
            EventHelper.FireAndForgetEvent(DropDownClosed, sender, e);
        }

        private void xpComfoBase_MouseDown(object sender, MouseEventArgs e)
        {
            if (xpComfoBase != null)
            {
                if (!(sender is XPComfoBase))
                {
                    this.DroppedDown = false;
                }

            }
        }

        protected override void OnGotFocus(EventArgs e)
        {
            // Focus given to the user control is handed on to the inner box so that typing reaches
            // it. This is skipped in the designer.
            if (!DesignMode && xpComfoBase.CanFocus)
            {
                xpComfoBase.Focus();
            }
        }

        private void XPComfo_VisibleChanged(object sender, EventArgs e)
        {
            if (this.Parent != null)
            {
                _backColor = this.Parent.BackColor;
            }
            else
            {
                _backColor = SystemColors.Control;
            }

            if (this.Visible)
            {
                if (btnMaskEdit.Visible)
                {
                    if (xpComfoBase.Width + 1 != btnMaskEdit.Left)
                    {
                        xpComfoBase.Width = btnMaskEdit.Left - 1;
                    }
                }
                else if (xpComfoBase.Width != this.Width)
                {
                    xpComfoBase.Width = this.Width;
                }
            }
            // Workaround - die Combobox lässt den rechten Rand nicht frei.
            this.Invalidate();
        }

        /// <summary>
        /// Setzt die Checkbox für das angegebene Item auf den gewünschten Status. Ist das Item nicht teil der ComboBox wird
        /// die Operation ohne Fehlermeldung ausgeführt allerdings bleibt der Status des ComboBox dann unverändert.
        /// </summary>
        /// <param name="item">Item für das der Check-Status geändert werden soll</param>
        /// <param name="checkedState">Neuer Check-Status</param>
        /// <param name="fireEvent">Löst Ereignis, bei Wertänderung aus</param>
        public void SetItemChecked(galvolin.ui.XPComfoItem item, bool checkedState, bool fireEvent = true, bool toggleValue = false)
        {
            xpComfoBase.SetItemChecked(item, checkedState, fireEvent, toggleValue);
        }

        /// <summary>
        /// Setzt die Checkbox für das angegebene Item auf den gewünschten Status.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="checkedState"></param>
        /// <param name="fireEvent"></param>
        public void SetItemChecked(int index, bool checkedState, bool fireEvent = true, bool toggleValue = false)
        {
            xpComfoBase.SetItemChecked(index, checkedState, fireEvent, toggleValue);
        }
        
        [DefaultValue(true)]
        [Category("galvolin.ui"), Description("Git zurück und legt fest, den TabStop des Dreipunkte-Knopfes.")]
        public bool TabStopButton
        {
            get
            {
                return btnMaskEdit.TabStop;
            }
            set
            {
                btnMaskEdit.TabStop = value;
            }
        }

        private void xpComfoBase_DrawItem(object sender, DrawItemEventArgs e)
        {
            if (DrawItem != null)
            {
                DrawItem(sender, e);
            }
        }

        [Category("galvolin.ui"), DefaultValue(false), Description("Schaltet bei Enterfocus die autom. Selection ab")]
        public bool NichtAutomatischSelektieren
        {
            get
            {
                return xpComfoBase.NichtAutomatischSelektieren;
            }
            set
            {
                xpComfoBase.NichtAutomatischSelektieren = value;
            }
        }
    }

    
}
