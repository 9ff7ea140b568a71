/*
 * A user control for editing a list of inventory items in a grid with columns for number, name,
 * count and declared value. It loads items from, and saves them to, IInventoryItem lists or XML
 * strings handled by Utils. While the grid is editable its last row is the new-row placeholder;
 * BuildGrid and SetRow prefill that row with count 1, value 1 and a row number. Each cell edit
 * sets error texts on the edited row. Adding rows raises CountChanged; removing rows raises it and
 * renumbers the first column.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.PostRegisters
{
    public partial class UCInventoryItems : UserControl
    {
        public event EventHandler CountChanged;
        public int Count
        { 
            get {
                // Read-only mode turns off row adding, so there is no placeholder row to subtract.
                // For example, 3 items plus the placeholder give RowCount 4 and Count 3.
                if (ReadOnly) return this._grid.RowCount;
                else
                    return this._grid.RowCount - 1;            
            }
        }

        private void RaiseCountChanged()
        {
            // Handlers get null event args.
            if (CountChanged != null)
                CountChanged(this, null);
        }

        public UCInventoryItems()
        {
            InitializeComponent();
            this.BuildGrid();
        }

        public void SetDefaultCurrentCell()
        {
            // Needs at least one row in the grid; it focuses the name cell of the first row.
            this._grid.CurrentCell = this._grid.Rows[0].Cells[1];
        }
        private void BuildGrid()
        {
            // Acts only when the last row is the placeholder, so a read-only grid is left alone.
            if (this._grid.RowCount != 0 && this._grid.Rows[this._grid.RowCount - 1].IsNewRow)
            {
                SetRow(this._grid.Rows[this._grid.RowCount - 1]);

                SetDefaultCurrentCell();                
            }
        }

        public void DataSave(IList<IInventoryItem> items)
        {
            // The caller's list is emptied first, so it ends up holding only the grid's rows.
            items.Clear();

            foreach (DataGridViewRow row in this._grid.Rows)
            {
                IInventoryItem item = new PostRegisters.Mock.InventoryItem();

                // Reads the number before the name check; an empty number cell, such as the
                // placeholder's, gives an empty string.
                item.Number = Convert.ToString(row.Cells[0].Value);

                // Rows whose name cell has no value, such as the placeholder, are not saved.
                object value = row.Cells[subjectColumnIndex].Value;
                if (value == null)
                    continue;

                item.Subject = value.ToString();
                string strCount = row.Cells[countColumnIndex].Value.ToString();

                int count;
                // A count that is not an integer is saved as 1, so "abc" becomes 1.
                if(!int.TryParse(strCount, out count))
                    count = 1;

                item.Count = count;

                string strValue = row.Cells[declaredValueColumnIndex].Value.ToString();
                
                float annonValue;
                // Parsing uses the current culture; text that cannot be parsed is saved as 1.
                if (!float.TryParse(strValue, out annonValue))                
                    annonValue = 1f;
                
                item.DeclaredValue = annonValue;

                items.Add(item);
            }
        }
        public void DataSave(out string xml_text, System.Xml.Formatting formatting)
        {
            List<IInventoryItem> items = new List<IInventoryItem>();

            this.DataSave(items);

            xml_text = Utils.InventoryItemsToXmlString(items, formatting);
        }
        public void DataSave(out string xml_text)
        {
            // Produces XML without indentation.
            this.DataSave(out xml_text, System.Xml.Formatting.None);
        }

        public void Clear()
        {
            this._grid.Rows.Clear();
            // BuildGrid prefills whatever placeholder row remains after clearing.
            this.BuildGrid();
        }

        public void DataLoad(IList<IInventoryItem> items)
        {
            this._grid.Rows.Clear();
            
            foreach (IInventoryItem item in items)
            {
                DataGridViewRow row = new DataGridViewRow();

                // Cells are added in column order, so item.Number goes into the position column.
                row.Cells.Add(new DataGridViewTextBoxCell() { Value = item.Number });
                row.Cells.Add(new DataGridViewTextBoxCell() { Value = item.Subject });
                row.Cells.Add(new DataGridViewTextBoxCell() { Value = item.Count });
                row.Cells.Add(new DataGridViewTextBoxCell() { Value = item.DeclaredValue });

                // Each Add raises RowsAdded, so CountChanged fires once per loaded item.
                this._grid.Rows.Add(row);
            }

            this.BuildGrid();
        }

        public void DataLoad(string xml_text)
        {
            // Null or empty text leaves the current rows untouched.
            if (!string.IsNullOrEmpty(xml_text))
            {
                IList<IInventoryItem> items = Utils.InventoryItemsFromXmlString(xml_text);

                DataLoad(items);            
            }
        }

        public bool ReadOnly
        {
            get { return !this._grid.Enabled; }
            set
            {
                this._grid.Enabled = !value;
                // Turning off row adding removes the placeholder row, which is why Count changes
                // its formula.
                this._grid.AllowUserToAddRows = this._grid.AllowUserToDeleteRows = !value;
                
                if(value) this._grid.ClearSelection();
            }
        }

        private void _grid_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // The last row is skipped; while the grid is editable, that row is the placeholder.
            if (e.RowIndex >= this._grid.Rows.Count - 1)
                return;

            DataGridViewRow row = this._grid.Rows[e.RowIndex];

            DataGridViewTextBoxCell cell;

            cell = row.Cells[subjectColumnIndex] as DataGridViewTextBoxCell;

            // An empty name only sets an error marker; the value is still kept.
            if (string.IsNullOrEmpty(cell.FormattedValue.ToString()))
                cell.ErrorText = "Название, не может быть пустым";
            else
                cell.ErrorText = string.Empty;

            cell = row.Cells[countColumnIndex] as DataGridViewTextBoxCell;
            int iValue = 0;
            // The row keeps its text even when the error is set; DataSave later falls back to 1.
            if (cell.FormattedValue != null && int.TryParse(cell.FormattedValue.ToString(), out iValue))
                cell.ErrorText = string.Empty;
            else
                cell.ErrorText = "Значение должно быть целым";

            cell = row.Cells[declaredValueColumnIndex] as DataGridViewTextBoxCell;
            float fValue = 0;
            if (cell.FormattedValue != null && float.TryParse(cell.FormattedValue.ToString(), out fValue))
                cell.ErrorText = string.Empty;
            else
                cell.ErrorText = "Значение должна быть дробным";
        }

        private void _grid_SelectionChanged(object sender, EventArgs e)
        {
            // A disabled grid can still report a selection, so the first selected cell is
            // deselected each time the selection changes.
            if (this._grid.SelectedCells.Count > 0 && !this._grid.Enabled)
                this._grid.SelectedCells[0].Selected = false;
        }

        private void _grid_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            this.RaiseCountChanged();
        }

        private void _grid_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            this.RaiseCountChanged();

            // Numbers every remaining row from 1 in display order, including the placeholder.
            int num = 1;

            foreach (DataGridViewRow row in this._grid.Rows)
            {
                row.Cells[0].Value = num;

                num++;
            }
        }

        private void cxGridUCInventoryItems_Resize(object sender, EventArgs e)
        {
            // The name column fills the leftover width. For example, 373 − 25 − 40 − 80 − 80 − 10
            // gives 138.
            this.colSubject.Width = this._grid.Width
                                            - this._grid.RowHeadersWidth
                                            - this.colPosition.Width
                                            - this.colCount.Width
                                            - this.colDeclaredValue.Width - 10; //margin
        }
        
        /// <summary>
        /// These indices follow the designer's column order, with the position column at 0.
        /// </summary>
        private static int subjectColumnIndex = 1;
        private static int countColumnIndex = 2;
        private static int declaredValueColumnIndex = 3;

        void SetRow(DataGridViewRow row)
        {
            row.Cells[countColumnIndex].Value = 1;
            row.Cells[declaredValueColumnIndex].Value = 1;

            // RowCount includes the placeholder itself, so with two items above it the placeholder
            // is numbered 3.
            row.Cells[0].Value = this._grid.RowCount;
        }

        private void _grid_UserAddedRow(object sender, DataGridViewRowEventArgs e)
        {
            // e.Row is the grid's new placeholder row, so each fresh placeholder gets the same
            // defaults.
            SetRow(e.Row);
        }
    }
}
