/*
 * Holds the field table's view options in two forms behind one interface. One is a plain object
 * with its own defaults. The other is a dialog whose check boxes are the only storage.
 * ViewFieldsSettings.Load copies the six values between any two implementations, for example from
 * a plain object into the dialog and back. Neither class applies the settings to a table or
 * filters rows itself.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Merger
{
	/// <summary>
	/// Which rows and columns the field table shows and whether key fields may be edited.
	/// </summary>
	public interface IViewFieldsSettings
	{
		bool ShowNewColumn { get; set; }
		bool EditKeyFields { get; set; }
		/// <summary>Rows whose old value is empty and the new one is set.</summary>
		bool ShowInfill { get; set; }
		/// <summary>Rows whose new value is empty and the old one is set.</summary>
		bool ShowAbsent { get; set; }
		bool ShowEmpty { get; set; }
		bool ShowEqual { get; set; }
	}

	public class ViewFieldsSettings : IViewFieldsSettings
	{
		/// <summary>
		/// Defaults: every option on except ShowEmpty and EditKeyFields, so key fields start
		/// locked.
		/// </summary>
		private bool m_ShowNewColumn = true;
		private bool m_EditKeyFields = false;
		private bool m_ShowInfill = true;
		private bool m_ShowAbsent = true;
		private bool m_ShowEmpty = false;
		private bool m_ShowEqual = true;

		public bool ShowNewColumn { get { return m_ShowNewColumn; } set { m_ShowNewColumn = value; } }
		public bool EditKeyFields { get { return m_EditKeyFields; } set { m_EditKeyFields = value; } }
		public bool ShowInfill { get { return m_ShowInfill; } set { m_ShowInfill = value; } }
		public bool ShowAbsent { get { return m_ShowAbsent; } set { m_ShowAbsent = value; } }
		public bool ShowEmpty { get { return m_ShowEmpty; } set { m_ShowEmpty = value; } }
		public bool ShowEqual { get { return m_ShowEqual; } set { m_ShowEqual = value; } }

		/// <summary>
		/// Copies every setting from src to dst.
		/// </summary>
		public static void Load(IViewFieldsSettings dst, IViewFieldsSettings src)
		{
			// Values are copied property by property through the interface, so either side may be
			// the form or the plain object. A setting added to the interface must also be added
			// here, or it is silently not carried over.
			dst.ShowNewColumn = src.ShowNewColumn;
			dst.EditKeyFields = src.EditKeyFields;
			dst.ShowInfill = src.ShowInfill;
			dst.ShowAbsent = src.ShowAbsent;
			dst.ShowEmpty = src.ShowEmpty;
			dst.ShowEqual = src.ShowEqual;
		}
	}

	/// <summary>
	/// Dialog that edits the view settings, one check box each.
	/// </summary>
	public class ViewFieldsSettingsForm : Form, IViewFieldsSettings
	{
		private CheckBox cbShowNewColumn = new CheckBox();
		private CheckBox cbEditKeyFields = new CheckBox();
		private CheckBox cbShowInfill = new CheckBox();
		private CheckBox cbShowAbsent = new CheckBox();
		private CheckBox cbShowEmpty = new CheckBox();
		private CheckBox cbShowEqual = new CheckBox();

		/// <summary>
		/// The check boxes start unchecked, so every property of a new form reads false until it is
		/// set, for example through Load. This differs from ViewFieldsSettings' defaults.
		/// </summary>
		public ViewFieldsSettingsForm()
		{
			Text = "Настройки";
			FormBorderStyle = FormBorderStyle.FixedDialog;
			StartPosition = FormStartPosition.CenterParent;
			// The chained assignment sets all three properties to false.
			MinimizeBox = MaximizeBox = ShowInTaskbar = false;
			// Layout check: the sixth row sits at 8 + 5 * 28 = 148 and, being 24 high, ends at
			// 172. That is above the buttons placed at y 186 in this 360 by 220 client area, so a
			// seventh row at 176 would overlap them.
			ClientSize = new Size(360, 220);
			AddCheck(cbShowNewColumn, "Показывать новые значения", 0);
			AddCheck(cbEditKeyFields, "Разрешить изменять ключевые поля", 1);
			AddCheck(cbShowInfill, "Показывать поля, пустые в базе", 2);
			AddCheck(cbShowAbsent, "Показывать поля, пустые в импортируемых данных", 3);
			AddCheck(cbShowEmpty, "Показывать пустые поля", 4);
			AddCheck(cbShowEqual, "Показывать совпадающие поля", 5);
			Button btnOk = new Button();
			btnOk.Text = "ОК";
			btnOk.DialogResult = DialogResult.OK;
			btnOk.Location = new Point(184, 186);
			Button btnCancel = new Button();
			btnCancel.Text = "Отмена";
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.Location = new Point(272, 186);
			Controls.Add(btnOk);
			Controls.Add(btnCancel);
			AcceptButton = btnOk;
			CancelButton = btnCancel;
		}

		private void AddCheck(CheckBox cb, string text, int line)
		{
			cb.Text = text;
			// Rows are 28 pixels apart, starting at y 8, and each box is 336 wide, which leaves 12
			// pixels on each side of the 360-wide client area.
			cb.Location = new Point(12, 8 + line * 28);
			cb.Size = new Size(336, 24);
			Controls.Add(cb);
		}

		/// <summary>
		/// The properties read and write the boxes directly, so after the dialog closes they show
		/// the boxes as the user left them, whether OK or Cancel was pressed. DialogResult is the
		/// only way to tell the two apart.
		/// </summary>
		public bool ShowNewColumn { get { return cbShowNewColumn.Checked; } set { cbShowNewColumn.Checked = value; } }
		public bool EditKeyFields { get { return cbEditKeyFields.Checked; } set { cbEditKeyFields.Checked = value; } }
		public bool ShowInfill { get { return cbShowInfill.Checked; } set { cbShowInfill.Checked = value; } }
		public bool ShowAbsent { get { return cbShowAbsent.Checked; } set { cbShowAbsent.Checked = value; } }
		public bool ShowEmpty { get { return cbShowEmpty.Checked; } set { cbShowEmpty.Checked = value; } }
		public bool ShowEqual { get { return cbShowEqual.Checked; } set { cbShowEqual.Checked = value; } }
	}
}
