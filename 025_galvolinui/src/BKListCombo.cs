/*
 * Owner-drawn combo box that, once created at run time, binds to the list from
 * DataSources.GetBKList and draws each entry as a right-aligned number column followed by its
 * text. Entries whose WBKuBK flag is false are drawn with the MissingTextColor brush instead of
 * black. BriefkopfNummer converts between the selection and an item's BKNr, giving -1 when there
 * is no usable selection. Briefdateien must be set before the control is created, since
 * OnCreateControl passes it to GetBKList.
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
	/// Summary description for BKListCombo.
	/// </summary>
	[DesignerCategory("galvolin.ui"), Description("SELVOLIO NET BKListCombo"), ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.BKListComboCtl.bmp")]
	public class BKListCombo : XPComboSimple
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Recreated whenever MissingTextColor is set, so OnDrawItem always uses the current color.
		/// </summary>
		private Brush	  _missing_text_brush;
		private Color   _missing_text_color = Color.Black;
		private bool		m_briefDatei = false;

		#region constructors

		public BKListCombo()
		{
			// Created before InitializeComponent so a brush exists before any item can be drawn.
			_missing_text_brush = new SolidBrush(_missing_text_color);
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		/// <summary>
		/// Chains to the parameterless constructor so the brush and components exist before the
		/// control joins the container.
		/// </summary>
		public BKListCombo(System.ComponentModel.IContainer container) : this()
		{
			///
			/// Required for Windows.Forms Class Composition Designer support
			///
			if(container != null)
				container.Add(this);
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			try
			{
				if(disposing && components != null)
					components.Dispose();
			}
			finally
			{
				// Runs in finally so the base control is released even if disposing components
				// throws.
				base.Dispose(disposing);
			}
		}

		#region Windows.Forms Class Composition Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion

		protected override void OnCreateControl()
		{
			base.OnCreateControl ();
			// At design time nothing is loaded and the combo stays an ordinary, non-owner-drawn
			// box.
			if (this.DesignMode == false)
			{

				// Variable owner drawing routes all painting through OnDrawItem below.
				this.DrawMode = DrawMode.OwnerDrawVariable;
				this.DataSource = DataSources.GetBKList (m_briefDatei);
			}
		}

		protected override void OnDrawItem(DrawItemEventArgs e)
		{
			try
			{
				// With e.Index -1 (edit area with nothing selected) the indexer throws and the
				// empty catch skips drawing.
				DataSources.BKComboItem i = (DataSources.BKComboItem)this.Items[e.Index];

				Rectangle r = e.Bounds;
				// The number column is as wide as "999" plus 8 pixels; if "999" measures 20 px,
				// the column is 28 px wide and the text starts at X = 33.
				r.Width = ((int)staticFuncs.MeasureDisplayStringWidth(e.Graphics, "999", this.Font)) + 8;

				StringFormat sf = new StringFormat();
				// Far alignment right-aligns numbers such as 7 and 123 on their last digit.
				sf.Alignment = StringAlignment.Far;

				Rectangle r2 = e.Bounds;
				r2.X = r.Width + 5;

				// DrawItemState.Selected has the value 1, so an odd state means the selected flag
				// is set.
				if(((int)e.State % 2) == 1)
				{
					e.Graphics.FillRectangle(UIBrushes.Highlight, e.Bounds);
					e.Graphics.DrawString(i.BKNr.ToString(), this.Font, UIBrushes.HighlightText,r, sf);
					e.Graphics.DrawString(i.Text, this.Font, UIBrushes.HighlightText, r2);
				}
				else
				{
					e.Graphics.FillRectangle(UIBrushes.Window, e.Bounds);
					// Entries with WBKuBK set are drawn black; the others use the configurable
					// missing-text brush.
					if(i.WBKuBK)
					{
						e.Graphics.DrawString(i.BKNr.ToString(), this.Font, UIBrushes.Black,r, sf);
						e.Graphics.DrawString(i.Text, this.Font, UIBrushes.Black, r2);
					}
					else
					{
						e.Graphics.DrawString(i.BKNr.ToString(), this.Font, _missing_text_brush,r, sf);
						e.Graphics.DrawString(i.Text, this.Font, _missing_text_brush, r2);
					}
				}
			}
			catch(Exception)
			{
			}

		}		
		
#			region Properties
		[Category("galvolin.ui"), Description("FIXME"), DefaultValue("0x000000")]
		public Color MissingTextColor
		{
			get
			{
				return _missing_text_color;
			}
			set
			{
				_missing_text_color = value;
				_missing_text_brush = new SolidBrush (_missing_text_color);
			}
		}
		[
			Category("galvolin.ui"), Description("FIXME"), DefaultValue(false)
		]
		public bool Briefdateien
		{
			get
			{
				return (m_briefDatei);
			}
			set
			{
				m_briefDatei = value;
				// Only the value stored in m_briefDatei reaches the data source, when
				// OnCreateControl binds the list.
				if (this.DesignMode == false)
					DataSources.GetBKList (m_briefDatei);
			}
		}
		[
			Category("galvolin.ui"), Description("FIXME"), DefaultValue(-1)
		]
		public int BriefkopfNummer
		{
			get
			{
				try
				{
					// With no selection, or a selection that is not a BKComboItem, this access
					// throws and the getter returns -1.
					DataSources.BKComboItem i = (DataSources.BKComboItem)this.SelectedItem;
					return (i.BKNr);
				}
				catch (Exception)
				{
					return (-1);
				}
			}
			set
			{
				try
				{
					// Picks the first item with a matching BKNr; if none matches, the current
					// selection stays unchanged.
					foreach (DataSources.BKComboItem i in this.Items)
						if (i.BKNr == value)
						{
							this.SelectedItem = i;
							break;
						}
				}
				catch
				{
				}
			}
		}
#			endregion
	}
}
