/*
 * Modal dialog that asks for a name for a set of grid settings, starting from the current name. OK
 * closes it only when the trimmed name is not empty and is not already in the given names;
 * otherwise it shows a warning and stays open. After an OK result the caller reads SettingsName.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Commons.Grid
{
	/// <summary>
	/// Ввод имени набора настроек грида. Пустое имя и имя, которое уже занято, не принимаются.
	/// </summary>
	public class FormChangeName : Form
	{
		private TextBox txtName = new TextBox();
		private Button btnOk = new Button();
		private Button btnCancel = new Button();
		/// <summary>
		/// The names that are already taken. When this is null, the duplicate check is skipped.
		/// </summary>
		private IList mNames;

		public FormChangeName(string name, IList names)
		{
			mNames = names;
			Text = "Название настроек";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			MaximizeBox = MinimizeBox = ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			ClientSize = new System.Drawing.Size(300, 70);
			txtName.SetBounds(10, 10, 280, 20);
			txtName.Name = "txtName";
			txtName.Text = name;
			btnOk.SetBounds(130, 40, 75, 23);
			btnOk.Text = "OK";
			btnOk.Click += new EventHandler(btnOk_Click);
			btnCancel.SetBounds(215, 40, 75, 23);
			btnCancel.Text = "Отмена";
			// Cancel closes the dialog through its DialogResult alone, with no checks.
			btnCancel.DialogResult = DialogResult.Cancel;
			Controls.AddRange(new Control[] { txtName, btnOk, btnCancel });
			// Enter runs the same checks as clicking OK.
			AcceptButton = btnOk;
			CancelButton = btnCancel;
		}

		public string SettingsName
		{
			// Trimmed, so " a " is checked and returned as "a".
			get { return txtName.Text.Trim(); }
		}

		private void btnOk_Click(object sender, EventArgs e)
		{
			if (SettingsName == "")
				Alert.Warning(this, "Введите название настроек");
			else if (mNames != null && mNames.Contains(SettingsName))
				Alert.Warning(this, "Настройки с таким названием уже есть");
			else
				DialogResult = DialogResult.OK;
		}
	}
}
