using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>
	/// A DataGridView that prints itself as a part of a PDoc (visible columns, header and rows,
	/// continued on further pages) and copies its cells as text, HTML or RTF.
	/// </summary>
	public class XPGrid : DataGridView, IPObject
	{
		private PrintDocument _printDocument;
		private Font _printFont;
		private int _nextRow;
		private int _bottom = 1;
		private bool _selectionOnly;
		private string _title = "";

		[Category("galvolin.ui")]
		[DefaultValue("")]
		public string Title
		{
			get { return _title; }
			set { _title = value; }
		}

		private bool _drawCellDividerH = true;
		private bool _drawCellDividerV = true;
		private string _formatString = "";

		/// <summary>Raised for every key the grid or its cell editor gets; Handled stops the grid's own handling.</summary>
		public event KeyEventHandler KeyDownEx;

		[Category("galvolin.ui")]
		public bool DrawCellBorders { get; set; } = true;

		[Category("galvolin.ui")]
		public bool DrawCellDividerH
		{
			get { return _drawCellDividerH; }
			set { _drawCellDividerH = value; SetCellBorderStyle(); }
		}

		[Category("galvolin.ui")]
		public bool DrawCellDividerV
		{
			get { return _drawCellDividerV; }
			set { _drawCellDividerV = value; SetCellBorderStyle(); }
		}

		[Category("galvolin.ui")]
		public Color BorderColor { get; set; } = Color.Empty;

		/// <summary>Columns as "caption|caption"; a leading &lt;, ^ or &gt; aligns the column left, centred or right.</summary>
		[Category("galvolin.ui")]
		[DefaultValue("")]
		public string FormatString
		{
			get { return _formatString; }
			set
			{
				_formatString = value ?? "";
				if (_formatString.Length == 0) return;
				string[] captions = _formatString.Split('|');
				while (ColumnCount < captions.Length)
					Columns.Add("col" + ColumnCount, "");
				for (int i = 0; i < captions.Length; i++)
				{
					string caption = captions[i];
					DataGridViewContentAlignment align = DataGridViewContentAlignment.MiddleLeft;
					if (caption.StartsWith("^")) align = DataGridViewContentAlignment.MiddleCenter;
					else if (caption.StartsWith(">")) align = DataGridViewContentAlignment.MiddleRight;
					if (caption.StartsWith("<") || caption.StartsWith("^") || caption.StartsWith(">")) caption = caption.Substring(1);
					Columns[i].HeaderText = caption;
					Columns[i].DefaultCellStyle.Alignment = align;
				}
			}
		}

		/// <summary>Printed columns are narrowed so that the table fits the page width.</summary>
		[Category("galvolin.ui")]
		public bool PrintFitToPageWidth { get; set; } = true;
		/// <summary>Printed cells take the grid's font instead of their cell styles.</summary>
		[Category("galvolin.ui")]
		public bool PrintIgnoreStyles { get; set; }
		/// <summary>Print shows a preview instead of printing at once.</summary>
		[Category("galvolin.ui")]
		public bool PrintShowPreview { get; set; }
		[Category("galvolin.ui")]
		public bool RTFNoColor { get; set; }
		[Category("galvolin.ui")]
		public int RtfWidth { get; set; }

		/// <summary>Fonts of the printed title and footer.</summary>
		[Category("galvolin.ui")]
		public Font TitleFont { get; set; } = UIGlobalVars.DefaultTitleFont;
		[Category("galvolin.ui")]
		public Font FooterFont { get; set; } = UIGlobalVars.DefaultFooterFont;

		/// <summary>Where Enter moves the current cell: down (as DataGridView does) or right, wrapping to the next row.</summary>
		public enum EnterBehaviorEnum { MoveCursorDown, MoveCursorRight }
		[Category("galvolin.ui")]
		[DefaultValue(EnterBehaviorEnum.MoveCursorDown)]
		public EnterBehaviorEnum EnterBehavior { get; set; }

		/// <summary>Appends a row whose cells are the tab-separated parts of the line.</summary>
		public int AddItem(string line)
		{
			string[] cells = (line ?? "").Split(staticFuncs.chrTab);
			if (ColumnCount < cells.Length)
				Array.Resize(ref cells, ColumnCount);
			return Rows.Add(cells);
		}

		public int AddItem(string[] cells) => AddItem(string.Join("\t", cells));

		private string _searchText = "";

		/// <summary>
		/// Searches the cells after the current one for the search text (case-insensitive), going on at the
		/// top; a new search, or one without text, asks for the text first. Selects and returns whether a hit was found.
		/// </summary>
		public bool IsInGrid(bool bNeueSuche = false)
		{
			if (bNeueSuche || _searchText.Length == 0)
			{
				_searchText = Microsoft.VisualBasic.Interaction.InputBox("Suchen nach:", "Suchen", _searchText);
				if (_searchText.Length == 0) return false;
			}
			int cols = ColumnCount, total = RowCount * cols;
			if (total == 0) return false;
			int start = CurrentCell == null ? -1 : CurrentCell.RowIndex * cols + CurrentCell.ColumnIndex;
			for (int i = 1; i <= total; i++)
			{
				int pos = (start + i) % total;
				DataGridViewCell cell = Rows[pos / cols].Cells[pos % cols];
				if (cell.Visible && Convert.ToString(cell.FormattedValue).IndexOf(_searchText, StringComparison.OrdinalIgnoreCase) >= 0)
				{
					CurrentCell = cell;
					return true;
				}
			}
			return false;
		}

		private bool MoveRightOnEnter(Keys keyData)
		{
			if (EnterBehavior != EnterBehaviorEnum.MoveCursorRight || (keyData & Keys.KeyCode) != Keys.Enter || CurrentCell == null)
				return false;
			int col = CurrentCell.ColumnIndex + 1, row = CurrentCell.RowIndex;
			while (col < ColumnCount && !Columns[col].Visible) col++;
			if (col >= ColumnCount)
			{
				col = 0;
				while (col < ColumnCount && !Columns[col].Visible) col++;
				row++;
			}
			if (row < RowCount && col < ColumnCount)
			{
				EndEdit();
				CurrentCell = Rows[row].Cells[col];
			}
			return true;
		}

		private void SetCellBorderStyle()
		{
			CellBorderStyle = _drawCellDividerH && _drawCellDividerV ? DataGridViewCellBorderStyle.Single
				: _drawCellDividerH ? DataGridViewCellBorderStyle.SingleHorizontal
				: _drawCellDividerV ? DataGridViewCellBorderStyle.SingleVertical
				: DataGridViewCellBorderStyle.None;
		}

		protected override bool ProcessDataGridViewKey(KeyEventArgs e)
		{
			if (KeyDownEx != null)
			{
				KeyDownEx(this, e);
				if (e.Handled) return true;
			}
			if (MoveRightOnEnter(e.KeyData)) return true;
			return base.ProcessDataGridViewKey(e);
		}

		protected override bool ProcessDialogKey(Keys keyData)
		{
			if (IsCurrentCellInEditMode && KeyDownEx != null)
			{
				KeyEventArgs e = new KeyEventArgs(keyData);
				KeyDownEx(this, e);
				if (e.Handled) return true;
			}
			if (MoveRightOnEnter(keyData)) return true;
			return base.ProcessDialogKey(keyData);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (DrawCellBorders && !BorderColor.IsEmpty)
			{
				using (Pen pen = new Pen(BorderColor))
					e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
			}
		}

		public void SetPrintDoc(PrintDocument printDocument)
		{
			_printDocument = printDocument;
		}

		public void Print()
		{
			Print(false);
		}

		public void Print(bool bSelectionOnly)
		{
			_selectionOnly = bSelectionOnly;
			PrintDocument doc = _printDocument ?? new PrintDocument();
			doc.BeginPrint += BeginPrint;
			doc.PrintPage += PrintPage;
			doc.EndPrint += endPrint;
			try
			{
				if (PrintShowPreview)
					using (PrintPreviewDialog preview = new PrintPreviewDialog() { Document = doc })
						preview.ShowDialog();
				else
					doc.Print();
			}
			finally
			{
				doc.BeginPrint -= BeginPrint;
				doc.PrintPage -= PrintPage;
				doc.EndPrint -= endPrint;
			}
		}

		public void BeginPrint(object sender, PrintEventArgs e)
		{
			_nextRow = 0;
		}

		/// <summary>Printing is over: the next print starts again at the first row.</summary>
		public void endPrint(object sender, PrintEventArgs e)
		{
			_nextRow = 0;
		}

		private bool RowPrinted(DataGridViewRow row)
		{
			return !row.IsNewRow && row.Visible && (!_selectionOnly || row.Selected);
		}

		public void PrintPage(object sender, PrintPageEventArgs e)
		{
			Font font = _printFont ?? Font;
			Graphics g = e.Graphics;
			float left = e.MarginBounds.Left;
			float y = g.RenderingOrigin.Y > 0 ? g.RenderingOrigin.Y : e.MarginBounds.Top;
			float lineHeight = font.GetHeight(g) + 4;
			float scale = e.MarginBounds.Width / (float)Math.Max(1, Columns.GetColumnsWidth(DataGridViewElementStates.Visible));
			if (scale > 1f || !PrintFitToPageWidth) scale = 1f;

			float x = left;
			foreach (DataGridViewColumn col in Columns)
			{
				if (!col.Visible) continue;
				g.DrawString(col.HeaderText, new Font(font, FontStyle.Bold), UIBrushes.Black, new RectangleF(x, y, col.Width * scale, lineHeight));
				x += col.Width * scale;
			}
			y += lineHeight;
			g.DrawLine(Pens.Black, left, y - 2, x, y - 2);

			e.HasMorePages = false;
			for (; _nextRow < Rows.Count; _nextRow++)
			{
				DataGridViewRow row = Rows[_nextRow];
				if (!RowPrinted(row)) continue;
				if (y + lineHeight > e.MarginBounds.Bottom)
				{
					e.HasMorePages = true;
					break;
				}
				x = left;
				foreach (DataGridViewColumn col in Columns)
				{
					if (!col.Visible) continue;
					Font cellFont = PrintIgnoreStyles ? font : row.Cells[col.Index].InheritedStyle.Font ?? font;
					g.DrawString(Convert.ToString(row.Cells[col.Index].FormattedValue), cellFont, UIBrushes.Black, new RectangleF(x, y, col.Width * scale, lineHeight));
					x += col.Width * scale;
				}
				y += lineHeight;
			}
			_bottom = (int)y;
		}

		public int GetBottom()
		{
			return _bottom;
		}

		public SubArea GetSubArea()
		{
			return null;
		}

		public void SetDefaultFont(Font font)
		{
			_printFont = font;
		}

		public void SetSelectionOnly(bool bSelectionOnly)
		{
			_selectionOnly = bSelectionOnly;
		}

		public string ToText()
		{
			return ToText(false);
		}

		/// <summary>One line a row, cells separated by tabs, the header first.</summary>
		public string ToText(bool bSelectionOnly)
		{
			_selectionOnly = bSelectionOnly;
			StringBuilder sb = new StringBuilder();
			AppendRow(sb, null, "\t", "\r\n", false);
			foreach (DataGridViewRow row in Rows)
				if (RowPrinted(row)) AppendRow(sb, row, "\t", "\r\n", false);
			return sb.ToString();
		}

		public string ToHTML()
		{
			return ToHTML(false);
		}

		public string ToHTML(bool bSelectionOnly)
		{
			_selectionOnly = bSelectionOnly;
			StringBuilder sb = new StringBuilder();
			if (!string.IsNullOrEmpty(_title))
				sb.Append("<h2>" + staticFuncs.StringToHTML(_title) + "</h2>");
			sb.Append("<table border=\"1\">\n<tr>");
			AppendRow(sb, null, "", "</tr>\n", true);
			foreach (DataGridViewRow row in Rows)
			{
				if (!RowPrinted(row)) continue;
				sb.Append("<tr>");
				AppendRow(sb, row, "", "</tr>\n", true);
			}
			sb.Append("</table>\n");
			return sb.ToString();
		}

		private void AppendRow(StringBuilder sb, DataGridViewRow row, string separator, string end, bool html)
		{
			bool first = true;
			foreach (DataGridViewColumn col in Columns)
			{
				if (!col.Visible) continue;
				if (!first) sb.Append(separator);
				first = false;
				string text = row == null ? col.HeaderText : Convert.ToString(row.Cells[col.Index].FormattedValue);
				if (html)
					sb.Append(row == null ? "<th>" : "<td>").Append(staticFuncs.StringToHTML(text)).Append(row == null ? "</th>" : "</td>");
				else
					sb.Append(text);
			}
			sb.Append(end);
		}

		public string ToRtf()
		{
			return ToRtf(false);
		}

		public string ToRtf(bool bSelectionOnly)
		{
			XPRtf rtf = new XPRtf();
			rtf.AddHTML(ToHTML(bSelectionOnly));
			return rtf.Rtf;
		}

		public void ToClipboard()
		{
			ToClipboard(false);
		}

		public void ToClipboard(bool bSelectionOnly)
		{
			DataObject data = new DataObject();
			data.SetData(DataFormats.Text, ToText(bSelectionOnly));
			data.SetData(DataFormats.Html, staticFuncs.HTMLFragmentPrepareForClipboard(_title, ToHTML(bSelectionOnly)));
			data.SetData(DataFormats.Rtf, ToRtf(bSelectionOnly));
			Clipboard.SetDataObject(data, true);
		}
	}
}
