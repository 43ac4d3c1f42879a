using System;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>
	/// The number pad of NumPadTouchPopUp: digits 0-9, comma and backspace, with two free buttons
	/// below (VB0, VB1) and, in four columns, two free buttons on the right (VR0, VR1). A button
	/// types its text into the attached control.
	/// </summary>
	internal class NumPadTouch : ToolStripControlHost
	{
		private readonly TableLayoutPanel _grid;

		public NumPadTouch() : base(new TableLayoutPanel())
		{
			_grid = (TableLayoutPanel)base.Control;
			AutoSize = false;
			VB0_Text = "";
			VB1_Text = "";
			VR0_Text = "";
			VR1_Text = "";
		}

		/// <summary>The control that receives the typed text.</summary>
		public new Control Control { get; set; }
		public bool FourColumns { get; set; }
		public string VB0_Text { get; set; }
		public string VB1_Text { get; set; }
		public string VR0_Text { get; set; }
		public string VR1_Text { get; set; }

		public void init_grid()
		{
			string[] keys = { "7", "8", "9", "4", "5", "6", "1", "2", "3", "0", ",", "\b", VB0_Text, VB1_Text };
			int columns = FourColumns ? 4 : 3;
			_grid.SuspendLayout();
			_grid.Controls.Clear();
			_grid.ColumnCount = columns;
			_grid.RowCount = 5;
			_grid.Size = new Size(Width, Height);
			int row = 0, col = 0;
			foreach (string key in keys)
			{
				AddKey(key, col, row);
				if (++col == 3) { col = 0; row++; }
			}
			if (FourColumns)
			{
				AddKey(VR0_Text, 3, 0);
				AddKey(VR1_Text, 3, 1);
			}
			_grid.ResumeLayout();
		}

		private void AddKey(string key, int col, int row)
		{
			if (string.IsNullOrEmpty(key)) return;
			Button b = new Button() { Text = key == "\b" ? "<-" : key, Tag = key, Dock = DockStyle.Fill, TabStop = false };
			b.Click += Key_Click;
			_grid.Controls.Add(b, col, row);
		}

		private void Key_Click(object sender, EventArgs e)
		{
			if (Control == null) return;
			string key = (string)((Button)sender).Tag;
			if (key == "\b")
			{
				if (Control.Text.Length > 0)
					Control.Text = Control.Text.Substring(0, Control.Text.Length - 1);
			}
			else
			{
				Control.Text += key;
			}
		}
	}
}
