/*
 * A combo box that lists the form files of one chosen form type and lets callers select an entry
 * by its file name. Setting FormularTyp at run time rebinds the data source to the files for that
 * type's extension. The nested converter lets the designer pick a type by name from a list that is
 * loaded once and shared by every instance. Items are expected to be DataSources.FormularComboItem
 * objects, and outside design mode the control draws them itself.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using galvolin.ui;

namespace galvolin.ui;

[DesignerCategory("galvolin.ui")]
[global::System.Drawing.ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.BKListComboCtl.bmp")]
[global::System.ComponentModel.Description("SELVOLIO NET FormularListCombo")]
public class FormularListCombo : XPComboSimple
{
    /// <summary>
    /// Gives the designer FormularTyp.Empty as the default, the same value InitializeComponent
    /// assigns, so an unchanged property is not written into designer code.
    /// </summary>
    public class DefaultFormularTypAttribute : DefaultValueAttribute
    {
        public DefaultFormularTypAttribute() : base(DataSources.FormularTyp.Empty)
        {
        }
    }

    /// <summary>
    /// Turns a type name typed or picked in the property grid into the matching FormularTyp from
    /// the shared list.
    /// </summary>
    private class FormularTypConverter : TypeConverter
    {
        public override bool GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The list sits in a static field, so it is fetched once and then reused by every
            // converter call and every control instance.
            if (_formular_typ_list == null)
            {
                _formular_typ_list = DataSources.GetFormularTypenListe();
            }

            return new TypeConverter.StandardValuesCollection(_formular_typ_list);
        }

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string))
            {
                return true;
            }

            return base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            if (_formular_typ_list == null)
            {
                _formular_typ_list = DataSources.GetFormularTypenListe();
            }

            if (value is string)
            {
                // Matching is by exact, case-sensitive Name and the first hit wins; a string with
                // no match falls through to the base converter instead of returning null.
                foreach (DataSources.FormularTyp item in _formular_typ_list)
                {
                    if (item.Name == (string)value)
                    {
                        return item;
                    }
                }
            }

            return base.ConvertFrom(context, culture, value);
        }
    }

    private IContainer components = null;

    private DataSources.FormularTyp _formular_typ;

    private static List<DataSources.FormularTyp> _formular_typ_list;

    [DebuggerNonUserCode()]
    public FormularListCombo(IContainer container)
        : this()
    {
        // Registering with the container ties this control's disposal to the disposal of its
        // owner.
        if (container != null)
        {
            container.Add(this);
        }
    }

    [DebuggerNonUserCode()]
    public FormularListCombo()
        : base()
    {
        InitializeComponent();
    }

    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
        try
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
        }
        finally
        {
            base.Dispose(disposing);
        }
    }

    [DebuggerStepThrough()]
    private void InitializeComponent()
    {
        components = new Container();
        _formular_typ = galvolin.ui.DataSources.FormularTyp.Empty;
    }
    protected override void OnCreateControl()
    {
        // Owner drawing is switched on only at run time, so the designer shows the standard
        // rendering.
        if (!DesignMode)
        {
            DrawMode = DrawMode.OwnerDrawVariable;
        }
    }

    public string FormularName
    {
        get
        {
            if (base.SelectedItem != null)
            {
                // Only the file-name part of the path is returned, lowercased, so a path ending in
                // Rechnung.FRM yields rechnung.frm.
                return Path.GetFileName((base.SelectedItem as DataSources.FormularComboItem).FilePath).ToLower();
            }

            return "";
        }
        set
        {
            // An empty value or an empty list clears the selection. Otherwise the first item whose
            // file name matches case-insensitively is selected, and when nothing matches, the
            // current selection is left as it was.
            if (!string.IsNullOrEmpty(value) && base.Items != null && base.Items.Count > 0)
            {
                for (int i = 0; i < base.Items.Count; i++)
                {
                    DataSources.FormularComboItem item = base.Items[i] as DataSources.FormularComboItem;
                    if (Path.GetFileName(item.FilePath).ToLower() == value.ToLower())
                    {
                        SelectedIndex = i;
                        return;
                    }
                }

                return;
            }

            SelectedIndex = -1;
        }
    }

    protected override void OnDrawItem(DrawItemEventArgs e)
    {
        try
        {
            // Index is -1 when there is no item to draw, and that case paints nothing.
            if (e.Index >= 0)
            {
                DataSources.FormularComboItem item = (DataSources.FormularComboItem)Items[e.Index];
                // The Selected flag of DrawItemState has the value 1, so an odd state means the
                // item is selected and is painted in highlight colors.
                if ((int)e.State % 2 == 1)
                {
                    e.Graphics.FillRectangle((Brush)UIBrushes.Highlight, e.Bounds);
                    e.Graphics.DrawString(item.Text, Font, (Brush)UIBrushes.HighlightText, e.Bounds);
                }
                else
                {
                    e.Graphics.FillRectangle((Brush)UIBrushes.Window, e.Bounds);
                    e.Graphics.DrawString(item.Text, Font, (Brush)UIBrushes.Black, e.Bounds);
                }
            }
        }
        catch (Exception)
        {
        }
    }

    [Category("galvolin.ui")]
    [DefaultFormularTyp]
    [Description("Formular-Typ für die Auswahl")]
    [TypeConverter(typeof(FormularTypConverter))]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
    public DataSources.FormularTyp FormularTyp
    {
        get
        {
            return _formular_typ;
        }
        set
        {
            _formular_typ = value;
            // In design mode only the value is stored. At run time a non-null type replaces the
            // data source with the files for its extension, while null keeps the current list.
            if (!DesignMode)
            {
                if (_formular_typ != null)
                {
                    base.DataSource = DataSources.GetFormularList(_formular_typ.Extension);
                }
            }
        }
    }
}
