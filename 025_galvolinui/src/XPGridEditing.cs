/*
 * Supplies the editors that DataGridView cells show while editing: an amount editor, a date cell
 * with its own editor, and a text cell with a button. Each cell names its editor through EditType,
 * so the grid creates that control, and InitializeEditingControl loads the cell's value into it.
 * Each of the three editors implements IDataGridViewEditingControl the same way. Left, Right, Home
 * and End stay in the editor, and every text change marks the value as changed and the current
 * cell as dirty, so the grid commits the edit when it ends.
 */
using System;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>
	/// The amount editor of XPBetragCell: an XPBetrag in a grid cell; the cell takes its Value.
	/// </summary>
	public class XPBetragEditingControl : XPBetrag, IDataGridViewEditingControl
	{
		/// <summary>
		/// The grid sets this property when it hosts the control; until then it is null, which is
		/// why OnTextChanged checks it.
		/// </summary>
		public DataGridView EditingControlDataGridView { get; set; }
		public int EditingControlRowIndex { get; set; }
		public bool EditingControlValueChanged { get; set; }
		public Cursor EditingPanelCursor { get { return base.Cursor; } }
		/// <summary>
		/// False: a change of value never makes the grid resize or move the editor.
		/// </summary>
		public bool RepositionEditingControlOnValueChange { get { return false; } }

		public object EditingControlFormattedValue
		{
			// The grid parses this string back into the cell value. A value set from outside goes
			// through Text.
			get { return Value.ToString(); }
			set { Text = Convert.ToString(value); }
		}

		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return EditingControlFormattedValue;
		}

		public void ApplyCellStyleToEditingControl(DataGridViewCellStyle style)
		{
			// The editor takes the cell's font and colours, so it looks like the cell it covers.
			Font = style.Font;
			ForeColor = style.ForeColor;
			BackColor = style.BackColor;
		}

		public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
		{
			// These four keys always stay in the editor, so the caret can move inside the text.
			// Any other key goes to the editor only when the grid does not claim it.
			switch (key & Keys.KeyCode)
			{
				case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End:
					return true;
				default:
					return !dataGridViewWantsInputKey;
			}
		}

		public void PrepareEditingControlForEdit(bool selectAll)
		{
			// selectAll is true when the grid wants the whole text replaced by typing.
			if (selectAll) SelectAll();
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			// Marking the cell dirty makes the grid commit the new value when editing ends.
			EditingControlValueChanged = true;
			if (EditingControlDataGridView != null)
				EditingControlDataGridView.NotifyCurrentCellDirty(true);
		}
	}

	/// <summary>
	/// Cell of XPDateEditColumn: a date, edited with an XPDateEdit; empty cells hold null.
	/// </summary>
	public class XPDateEditCell : DataGridViewTextBoxCell
	{
		public XPDateEditCell()
		{
			// Format "d" displays the date in the current culture's short date form.
			Style.Format = "d";
		}

		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			// EditingControl is the instance the grid created from EditType, so the cast holds.
			XPDateEditingControl ctl = (XPDateEditingControl)DataGridView.EditingControl;
			// A cell value that is not a DateTime, such as null or DBNull, leaves the editor
			// empty.
			ctl.Value = Value as DateTime?;
		}

		public override Type EditType
		{
			get { return typeof(XPDateEditingControl); }
		}

		public override Type ValueType
		{
			// DateTime is the type the grid converts parsed text into.
			get { return typeof(DateTime); }
		}

		public override object DefaultNewRowValue
		{
			// New rows start with no date, not with today's date.
			get { return null; }
		}

		internal class XPDateEditingControl : XPDateEdit, IDataGridViewEditingControl
		{
			public DataGridView EditingControlDataGridView { get; set; }
			public int EditingControlRowIndex { get; set; }
			public bool EditingControlValueChanged { get; set; }
			public Cursor EditingPanelCursor { get { return base.Cursor; } }
			public bool RepositionEditingControlOnValueChange { get { return false; } }

			public object EditingControlFormattedValue
			{
				// An empty date gives an empty string, which the grid sees as an empty cell.
				get { return Value.HasValue ? Value.Value.ToShortDateString() : ""; }
				set { Text = Convert.ToString(value); }
			}

			public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
			{
				return EditingControlFormattedValue;
			}

			public void ApplyCellStyleToEditingControl(DataGridViewCellStyle style)
			{
				Font = style.Font;
				ForeColor = style.ForeColor;
				BackColor = style.BackColor;
			}

			public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
			{
				switch (key & Keys.KeyCode)
				{
					case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End:
						return true;
					default:
						return !dataGridViewWantsInputKey;
				}
			}

			public void PrepareEditingControlForEdit(bool selectAll)
			{
				if (selectAll) SelectAll();
			}

			protected override void OnTextChanged(EventArgs e)
			{
				base.OnTextChanged(e);
				// Same dirty marking as the amount editor, so the grid commits the date at the end
				// of the edit.
				EditingControlValueChanged = true;
				if (EditingControlDataGridView != null)
					EditingControlDataGridView.NotifyCurrentCellDirty(true);
			}
		}
	}
}

namespace galvolin.ui
{
	/// <summary>Cell of XPTextAndButtonColumn: a text, edited in a text box with a "..." button.</summary>
	public class XPTextAndButtonCell : DataGridViewTextBoxCell
	{
		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			// Convert.ToString turns a null value into "", so an empty cell opens with an empty
			// text box.
			DataGridView.EditingControl.Text = Convert.ToString(Value);
		}

		public override Type EditType
		{
			get { return typeof(TextAndButtonEditingControl); }
		}

		internal class TextAndButtonEditingControl : TextAndButton, IDataGridViewEditingControl
		{
			public DataGridView EditingControlDataGridView { get; set; }
			public int EditingControlRowIndex { get; set; }
			public bool EditingControlValueChanged { get; set; }
			public Cursor EditingPanelCursor { get { return base.Cursor; } }
			public bool RepositionEditingControlOnValueChange { get { return false; } }

			public object EditingControlFormattedValue
			{
				// The text is both the formatted value and the value handed back to the cell,
				// without any parsing.
				get { return Text; }
				set { Text = Convert.ToString(value); }
			}

			public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
			{
				return Text;
			}

			public void ApplyCellStyleToEditingControl(DataGridViewCellStyle style)
			{
				// Only the font is taken; this editor keeps its own colours.
				Font = style.Font;
			}

			public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
			{
				switch (key & Keys.KeyCode)
				{
					case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End:
						return true;
					default:
						return !dataGridViewWantsInputKey;
				}
			}

			public void PrepareEditingControlForEdit(bool selectAll)
			{
				if (selectAll) SelectAll();
			}

			protected override void OnTextChanged(EventArgs e)
			{
				base.OnTextChanged(e);
				// Any change, whether typed or set through the button, marks the cell dirty for
				// commit.
				EditingControlValueChanged = true;
				if (EditingControlDataGridView != null)
					EditingControlDataGridView.NotifyCurrentCellDirty(true);
			}
		}
	}
}
