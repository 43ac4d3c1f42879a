/*
 * Provides a context menu of undo, cut, copy, paste, delete and select-all for one text box, each
 * item passing its click straight to the matching method of that box. The items are built once in
 * the constructor, and on every opening OnOpening enables them again from the box's current
 * selection and the clipboard.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace galvolin.ui
{
	public class DefaultContexMenuStrip : ContextMenuStrip
	{
		/// <summary>
		/// The text box every item acts on; OnOpening reads its selection with no null check, so it
		/// must be set.
		/// </summary>
		private TextBoxBase t;
		private ToolStripMenuItem _tsmi_undo;
		private ToolStripMenuItem _tsmi_cut;
		private ToolStripMenuItem _tsmi_copy;
		private ToolStripMenuItem _tsmi_paste;
		private ToolStripMenuItem _tsmi_delete;
		private ToolStripMenuItem _tsmi_select_all;

		public DefaultContexMenuStrip(TextBoxBase textBox)
		{
			t = textBox;

			_tsmi_undo = new ToolStripMenuItem("&Rückgängig", null, new EventHandler(OnUndo));
			this.Items.Add(_tsmi_undo);
			// A "-" entry becomes a separator in the tool strip.
			this.Items.Add("-");
			_tsmi_cut = new ToolStripMenuItem("&Ausschneiden", null, new EventHandler(OnCut));
			this.Items.Add(_tsmi_cut);
			_tsmi_copy = new ToolStripMenuItem("&Kopieren", null, new EventHandler(OnCopy));
			this.Items.Add(_tsmi_copy);
			_tsmi_paste = new ToolStripMenuItem("&Einfügen", null, new EventHandler(OnPaste));
			this.Items.Add(_tsmi_paste);
			_tsmi_delete = new ToolStripMenuItem("&Löschen", null, new EventHandler(OnDelete));
			this.Items.Add(_tsmi_delete);
			this.Items.Add("-");
			_tsmi_select_all = new ToolStripMenuItem("Alles &markieren", null, new EventHandler(OnSelect));
			this.Items.Add(_tsmi_select_all);
		}

		/// <summary>
		/// Undo is never changed here and stays enabled.
		/// </summary>
		protected override void OnOpening(CancelEventArgs e)
		{
			base.OnOpening(e);

			bool hasSelected = !String.IsNullOrEmpty(t.SelectedText);

			_tsmi_cut.Enabled = hasSelected;
			_tsmi_copy.Enabled = hasSelected;
			_tsmi_paste.Enabled = Clipboard.ContainsText();
			_tsmi_delete.Enabled = hasSelected;
			// Select all is off only when the selection covers the whole text: for the text "abc",
			// selecting "abc" disables it, while selecting "ab" or nothing enables it.
			bool hasAnythingToBeSelected = String.IsNullOrEmpty(t.SelectedText) || (t.SelectedText != t.Text);
			_tsmi_select_all.Enabled = hasAnythingToBeSelected;
		}

		private void OnSelect(object sender, EventArgs e)
		{
			t.SelectAll();
		}

		private void OnDelete(object sender, EventArgs e)
		{
			t.Clear();
		}

		private void OnPaste(object sender, EventArgs e)
		{
			t.Paste();
		}

		private void OnCopy(object sender, EventArgs e)
		{
			t.Copy();
		}

		private void OnCut(object sender, EventArgs e)
		{
			t.Cut();
		}

		private void OnUndo(object sender, EventArgs e)
		{
			t.Undo();
		}
	}
}
