/*
 * Builds the field's own editor from the row's specifier, fills it with the current merged text,
 * and places two copy buttons, OK and Cancel in one row under it. The copy buttons only change the
 * editor's text. The merged object is written once, in OnClosed, and only when the dialog ends
 * with OK, so Cancel or closing the window leaves it as it was.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Dialog that edits the merged value of one field in the field's own editor, with the old and
	/// new values to copy from. OK writes the text to the merged object.
	/// </summary>
	public class ValueResolver : Form
	{
		private FieldValues m_Row;
		private Control m_Editor;

		public ValueResolver(FieldValues row)
		{
			m_Row = row;
			Text = row.Name;
			FormBorderStyle = FormBorderStyle.SizableToolWindow;
			StartPosition = FormStartPosition.CenterParent;
			ShowInTaskbar = false;

			m_Editor = row.GetSpecifier().CreateEditor();
			m_Editor.Text = row.Merged;
			m_Editor.Location = new Point(8, 8);

			Button btnOld = new Button();
			btnOld.Text = FieldTable.colOldTitle;
			btnOld.Click += delegate { m_Editor.Text = m_Row.Old; };
			Button btnNew = new Button();
			btnNew.Text = FieldTable.colNewTitle;
			btnNew.Click += delegate { m_Editor.Text = m_Row.New; };
			Button btnOk = new Button();
			btnOk.Text = "ОК";
			btnOk.DialogResult = DialogResult.OK;
			Button btnCancel = new Button();
			btnCancel.Text = "Отмена";
			btnCancel.DialogResult = DialogResult.Cancel;

			// Buttons go 8 pixels below the editor: the copy buttons are 110 wide and the others
			// 75, with 6 between. That puts x at 8+116+116+81+81 = 402 after the loop, and the
			// width becomes the larger of 404 and the editor's right edge plus 8.
			int y = m_Editor.Bottom + 8;
			int x = 8;
			foreach (Button b in new Button[] { btnOld, btnNew, btnOk, btnCancel })
			{
				b.Location = new Point(x, y);
				b.Width = b == btnOld || b == btnNew ? 110 : 75;
				x += b.Width + 6;
				Controls.Add(b);
			}
			Controls.Add(m_Editor);
			ClientSize = new Size(Math.Max(x + 2, m_Editor.Right + 8), y + btnOk.Height + 8);
			// A multiline text box gets no accept button, so pressing Enter in it is not taken as
			// OK.
			AcceptButton = m_Editor is TextBox && ((TextBox)m_Editor).Multiline ? null : btnOk;
			CancelButton = btnCancel;
		}

		protected override void OnClosed(EventArgs e)
		{
			if (DialogResult == DialogResult.OK)
				m_Row.Merged = m_Editor.Text;
			base.OnClosed(e);
		}
	}
}
