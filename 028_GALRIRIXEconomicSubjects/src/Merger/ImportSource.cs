/*
 * A user control for choosing the contact file to import and three import options. Each property
 * reads or writes its control directly, so values are whatever the user currently sees. The browse
 * button opens a file dialog seeded with the current name and writes the result back only when the
 * user confirms.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Choice of the file to import (.xml or .csv) and of the import options.
	/// </summary>
	public class ImportSource : UserControl
	{
		private TextBox txtFileName;
		private Button btnBrowse;
		private CheckBox cbDoNotCheckDuplicates;
		private CheckBox cbDoNotNoteImportSource;
		private CheckBox cbVerboseOutput;

		public ImportSource()
		{
			Controls.Add(new Label() { Text = "Файл:", Location = new Point(0, 11), AutoSize = true });
			// Anchored left and right so the box stretches with the control while the button stays
			// pinned to the right edge.
			txtFileName = new TextBox() { Location = new Point(48, 8), Width = 340, Anchor = AnchorStyles.Left | AnchorStyles.Top | AnchorStyles.Right };
			btnBrowse = new Button() { Text = "Обзор...", Location = new Point(396, 7), Width = 90, Anchor = AnchorStyles.Top | AnchorStyles.Right };
			btnBrowse.Click += btnBrowse_Click;
			cbDoNotCheckDuplicates = new CheckBox() { Text = "Не проверять дубликаты", Location = new Point(0, 40), Width = 400 };
			cbDoNotNoteImportSource = new CheckBox() { Text = "Не записывать в примечания информацию об источнике импорта", Location = new Point(0, 64), Width = 480 };
			cbVerboseOutput = new CheckBox() { Text = "Подробный вывод", Location = new Point(0, 88), Width = 400 };
			Controls.AddRange(new Control[] { txtFileName, btnBrowse, cbDoNotCheckDuplicates, cbDoNotNoteImportSource, cbVerboseOutput });
		}

		/// <summary>
		/// The raw text of the box, not checked for existence or extension here.
		/// </summary>
		public string FileName
		{
			get { return txtFileName.Text; }
			set { txtFileName.Text = value; }
		}

		public bool DoNotCheckDuplicates
		{
			get { return cbDoNotCheckDuplicates.Checked; }
			set { cbDoNotCheckDuplicates.Checked = value; }
		}

		public bool DoNotNoteImportSource
		{
			get { return cbDoNotNoteImportSource.Checked; }
			set { cbDoNotNoteImportSource.Checked = value; }
		}

		public bool VerboseOutput
		{
			get { return cbVerboseOutput.Checked; }
			set { cbVerboseOutput.Checked = value; }
		}

		private void btnBrowse_Click(object sender, EventArgs e)
		{
			using (OpenFileDialog dlg = new OpenFileDialog())
			{
				// The first filter entry shows .xml and .csv together; the second shows every
				// file.
				dlg.Filter = "Контрагенты (*.xml;*.csv)|*.xml;*.csv|Все файлы (*.*)|*.*";
				// The dialog opens on the current name; a cancelled dialog leaves FileName as it
				// was.
				dlg.FileName = FileName;
				if (dlg.ShowDialog(this) == DialogResult.OK)
					FileName = dlg.FileName;
			}
		}
	}
}
