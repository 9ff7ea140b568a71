/*
 * Edits a list of named custom fields in a two-column grid, loaded with DataLoad and written back
 * with DataSave. Names typed in the grid are suggested from the home's custom fields. Edits,
 * deletions and each keystroke in the editor raise the handler registered through
 * InitializeValidation, while ValidateControls runs the grid's own check. The box below the grid
 * repeats the selected row's name and value in full.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using GALRIRIX.Common;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	public partial class UCCustomFields : UserControl
	{
		/// <summary>
		/// Allows Latin and Cyrillic letters including ё, digits, commas and spaces, one or more of
		/// them; any other character marks the name cell as invalid.
		/// </summary>
		public static string CustomFieldNamePattern = @"^([a-z]|[A-Z]|[а-я]|[А-Я]|\d|,| |ё|Ё)+$";

		private EventHandler ValidationFields;

		private AutoCompleteStringCollection accNames = new AutoCompleteStringCollection();

		public AutoCompleteStringCollection AutoCompleteVariants
		{
			get { return accNames; }
		}

		public UCCustomFields()
		{
			InitializeComponent();
		}

		public void DataLoad(ICustomFields fields, IHome home)
		{
			if (home != null && home.CustomFields != null)
			{
				FillAutoCompleteVariants(home);
			}

			if (fields != null)
			{
				FillTable(fields);
			}
		}

		public void FillAutoCompleteVariants(ICustomFields variants)
		{
			foreach (ICustomField cf in variants.CustomFields)
			{
				accNames.Add(cf.Name);
			}
		}

		/// <summary>
		/// Rebuilds the grid from scratch, cloning each column's cell template so every new row
		/// gets cells of the right type, in column order.
		/// </summary>
		public void FillTable(ICustomFields fields)
		{
			dgvCustomFields.Rows.Clear();
			foreach (ICustomField field in fields.CustomFields)
			{
				DataGridViewRow newRow = new DataGridViewRow();
				foreach (DataGridViewColumn column in dgvCustomFields.Columns)
				{
					DataGridViewCell newCell = (DataGridViewCell) column.CellTemplate.Clone();
					if (column == colName)
					{
						newCell.Value = field.Name;
					}
					else if (column == colValue)
					{
						newCell.Value = field.Value;
					}
					newRow.Cells.Add(newCell);
				}
				dgvCustomFields.Rows.Add(newRow);
			}
		}

		/// <summary>
		/// Replaces the stored list rather than merging into it and skips the new-row placeholder;
		/// a missing value is saved as an empty string, while the name is kept as the cell holds
		/// it.
		/// </summary>
		public void DataSave(ICustomFields fields)
		{
			fields.CustomFields.Clear();
			DataGridViewColumnCollection columns = dgvCustomFields.Columns;
            foreach (DataGridViewRow row in dgvCustomFields.Rows)
            {
                if (!row.IsNewRow)
                {
                    ICustomField field = new CustomField();
                    field.Name = row.Cells[columns.IndexOf(colName)].Value as string;
                    field.Value = row.Cells[columns.IndexOf(colValue)].Value as string;
					if (field.Value == null)
					{
						field.Value = string.Empty;
					}
                	fields.CustomFields.Add(field);
				}
			}
		}

		private void dgvCustomFields_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
		{
			DataGridView dgv = sender as DataGridView;
			// Hooking TextChanged makes validation run as the user types, which is why the grid
			// reads the editor's live text.
			TextBox textBox = e.Control as TextBox;
			if (textBox != null)
			{
				textBox.TextChanged += dgvCustomFields_CellValueChanged;
			}

			// The grid reuses its editing text box across columns, so suggestions are switched off
			// again for the value column.
			if (textBox != null && dgv != null && 
				dgv.CurrentCell.ColumnIndex == dgv.Columns.IndexOf(colName))
			{
				textBox.AutoCompleteMode = AutoCompleteMode.Suggest;
				textBox.AutoCompleteCustomSource = accNames;
				textBox.AutoCompleteSource = AutoCompleteSource.CustomSource;
			}
			else
			{
				textBox.AutoCompleteMode = AutoCompleteMode.None;
			}
		}

        private void dgvCustomFields_CellValueChanged(object sender, EventArgs e)
        {
			if (ValidationFields != null)
			{
				ValidationFields(dgvCustomFields, e);
			}
		}
		private void btnDel_Click(object sender, EventArgs e)
		{
			if (dgvCustomFields.CurrentRow != null)
			{
				// Nothing is removed when the current row is the first one and has no name, as in
				// a grid that holds only the placeholder.
				if (dgvCustomFields.CurrentRow.Index == 0 &&
					dgvCustomFields.CurrentRow.Cells[0].Value == null)
				{
					return;
				}
				dgvCustomFields.Rows.Remove(dgvCustomFields.CurrentRow);
				ValidationFields(dgvCustomFields, e);
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // The last row is the grid's new-row placeholder; selecting its name cell and starting
            // an edit lets the user type a new field directly.
            DataGridViewRow newRow = dgvCustomFields.Rows[dgvCustomFields.Rows.Count - 1];
			newRow.Visible = true;
			dgvCustomFields.FirstDisplayedScrollingRowIndex = newRow.Index;
			newRow.Selected = true;
			DataGridViewCell nameCell = newRow.Cells[dgvCustomFields.Columns.IndexOf(colName)];
			nameCell.Selected = true;;
			dgvCustomFields.CurrentCell = nameCell;
			dgvCustomFields.BeginEdit(false);
		}

        private void dgvCustomFields_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
			if (ValidationFields != null) 
            {
				ValidationFields(sender, e);
				// Refreshes the detail labels, since the committed value of the selected row may
				// have just changed.
				dgvCustomFields_SelectionChanged(null, null);
            }
		}

		public void InitializeValidation(EventHandler handler)
		{
			ValidationFields += handler;
		}

		public void ValidateControls(ValidationContext validator) 
		{
			dgvCustomFields.ValidateCustomFields(validator);
		}

		private void dgvCustomFields_SelectionChanged(object sender, EventArgs e)
		{
			// With full-row selection and multi-select off, at most one row is selected; when none
			// is, the labels keep their previous text.
			DataGridViewRow row = dgvCustomFields.SelectedRows.Count > 0 ? dgvCustomFields.SelectedRows[0] : null;
			if (row != null)
			{
				object name = row.Cells[0].Value;
				object value = row.Cells[1].Value;
				lblCustomFieldName.Text = string.Format("Название: {0}", name != null ? name.ToString() : string.Empty);
				lblCustomFieldValue.Text = string.Format("Значение: {0}", value != null ? value.ToString() : string.Empty);
			}
		}
    }
}
