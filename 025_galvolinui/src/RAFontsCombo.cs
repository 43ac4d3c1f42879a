/*
 * Fills the list with the names of the installed font families the first time the control is
 * created at run time. Each drop-down entry is measured and drawn in its own font at ItemFontSize.
 * The edit portion keeps the control's own font.
 */
using System;
using System.Design;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;

using galvolin.ui;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for RAFontsCombo.
	/// </summary>
	[DesignerCategory("galvolin.ui"), Description("SELVOLIO NET FontsComboBox"), ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.RAFontsComboCtl.bmp")]
	public class RAFontsCombo : XPComboSimple
	{
		#region constructors

		public RAFontsCombo() {}

		#endregion
		protected override void OnCreateControl()
		{
			base.OnCreateControl ();
			// An empty list is the condition, so a second OnCreateControl call does not add every
			// family again.
			if (this.DesignMode == false && Items.Count == 0)
			{
				foreach (FontFamily f in FontFamily.Families)
				{
					try
					{
						this.Items.Add (f.Name);
					}
					catch (Exception)
					{
					}
				}
				// MeasureItem is raised only in variable owner-draw mode, which is set on the next
				// line.
				MeasureItem += new MeasureItemEventHandler (this.MyOnMeasureItem);
				this.DrawMode = DrawMode.OwnerDrawVariable;
				this.DropDownHeight = 300 ;
			}
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			try
			{
				SolidBrush brush = new SolidBrush(this.BackColor);
				Font f = null;

				// For e.Index -1 (edit area with no selection) f stays null and only the
				// background is painted.
				if (e.Index >= 0)
					f = staticFuncs.NewFont ((string)this.Items[e.Index], m_ItemFontSize);

				// The edit portion uses the control's Font so the closed box keeps its normal
				// height regardless of font.
				if ((e.State & DrawItemState.ComboBoxEdit) == DrawItemState.ComboBoxEdit)
				{
					e.Graphics.FillRectangle(brush, e.Bounds);
					if (f != null)
						e.Graphics.DrawString(f.Name, this.Font, UIBrushes.Black,e.Bounds);
				}
				else if (((int)e.State % 2) == 1)
				{
					e.Graphics.FillRectangle(UIBrushes.Highlight, e.Bounds);
					if (f != null)
						e.Graphics.DrawString(f.Name, f, UIBrushes.HighlightText, e.Bounds);
				}
				else
				{
					e.Graphics.FillRectangle(brush, e.Bounds);
					if (f != null)
						e.Graphics.DrawString(f.Name, f, UIBrushes.Black, e.Bounds);
				}
			}
			catch (Exception)
			{
			}
		}		


		/// <summary>
		/// Used by both MyOnMeasureItem and OnDrawItem.
		/// </summary>
		private float m_ItemFontSize = 12;

		[Category("galvolin.ui"), Description("Legt fest und gibt zurück, die Schriftgröße der Listen-Einträge (Zeichensätze)"), DefaultValue(14F)]
		public float ItemFontSize
		{
			set
			{
				m_ItemFontSize = value;
			}
			get
			{
				return (m_ItemFontSize);
			}
		}

		private void MyOnMeasureItem(object sender, MeasureItemEventArgs e)
		{
			try
			{
				Font f = staticFuncs.NewFont ((string)this.Items[e.Index], m_ItemFontSize);
				// The height is measured with the entry's own font and a 1024-pixel layout width;
				// if anything fails, the height falls back to 0.
				SizeF il = e.Graphics.MeasureString (this.Items[e.Index].ToString (), f, 1024);
				e.ItemHeight = (int)il.Height;
			}
			catch (Exception)
			{
				e.ItemHeight = 0;
			}
		}
	}
}
