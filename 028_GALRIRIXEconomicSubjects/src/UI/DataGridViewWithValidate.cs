/*
 * Checks the custom-field grid's names before they are saved, tints each name cell, and passes one
 * pass/fail condition to a ValidationContext. ValidateCustomFields walks the rows and gets each
 * name and value through GetValidateRowData, so text still being typed is counted. It colors cells
 * through SetCellStyle, which paints the editor instead when the cell is open. Rows with neither a
 * name nor a value are removed once the walk is finished.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.UI
{
    internal class DataGridViewWithValidate : System.Windows.Forms.DataGridView
    {
		/// <summary>
		/// Reads the committed cell values first, then replaces the column being edited with the
		/// editor's live text, because a cell's Value is not updated until the edit is committed.
		/// </summary>
		private void GetValidateRowData(
				DataGridViewRow row,
				ref string name,
				ref string value)
        {
            name =  row.Cells[0].Value != null ? (row.Cells[0].Value as String).Trim() :
				string.Empty;
            value = row.Cells[1].Value != null ? (row.Cells[1].Value as String).Trim() : 
				string.Empty;

            if (EditingControl != null)
			{
				TextBox textBoxEditing = EditingControl as TextBox;
				if (textBoxEditing != null)
				{
					DataGridViewCell cell = CurrentCell;
					if (cell.RowIndex == row.Index)
					{
						switch (cell.ColumnIndex)
						{
							case 0:
								name = textBoxEditing.Text.Trim();
								break;

							case 1:
								value = textBoxEditing.Text.Trim();
								break;
						}
					}
				}
			}
		}

        private void SetCellStyle(
				DataGridViewCell cell, 
				Color color)
        {
            // While a cell is being edited its editor sits on top of it, so the cell's own style
            // would not show; the editing panel and control are painted instead.
            if (this.CurrentCell == cell && this.CurrentCell.IsInEditMode && 
				this.EditingControl != null && this.EditingPanel != null)
            {
				// For Cell Editing order
				this.EditingPanel.BackColor = color;
				this.EditingControl.BackColor = color;
            }
            else
            {
				cell.Style.BackColor = color;
            }
        }

		public void ValidateCustomFields(ValidationContext validator)
		{
			IList<string> names = new List<string>();
			IList<DataGridViewRow> rowsToRemove = new List<DataGridViewRow>();
			foreach (DataGridViewRow row in this.Rows)
			{
				if (!row.IsNewRow)
				{
					string name = string.Empty, value = string.Empty;

					GetValidateRowData(row, ref name, ref value);

					if (string.IsNullOrEmpty(name) && string.IsNullOrEmpty(value))
					{
						rowsToRemove.Add(row);
					}

					// A name is flagged when it is empty, already seen in an earlier row, or does
					// not match the allowed pattern; with duplicates only the first occurrence
					// stays white.
					if (string.IsNullOrEmpty(name) || names.Contains(name) ||
						!Regex.IsMatch(name, UCCustomFields.CustomFieldNamePattern))
					{
						SetCellStyle(row.Cells[0], Color.Salmon);
					}
					else
                    {
                        names.Add(name);
                        SetCellStyle(row.Cells[0], Color.White);
					}
				}
			}

			// Removal waits until the walk is over so the row collection is not changed while it
			// is being enumerated.
			foreach (DataGridViewRow rowToRemove in rowsToRemove)
			{
				try
				{
					this.Rows.Remove(rowToRemove);
				}
                catch
                {
				}
			}

			// The condition is false only when every remaining row holds a distinct valid name;
			// the +1 counts the new-row placeholder, e.g. three good names plus the placeholder
			// give 3 + 1 = 4 rows.
			validator.ValidateIf(this, names.Count + 1 != this.Rows.Count, string.Empty);
		}
    }
}
