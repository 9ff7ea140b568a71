/*
 * Attaches a pop-up search box to an Xceed GridControl. After Initialize, a keystroke in the grid
 * opens a text box over the header cell of the chosen column. Each text change highlights every
 * data row whose displayed value in that column matches the text. It then makes the first match
 * current and raises SearchChangedEvent with the match count. The search column is picked by
 * clicking a data cell, and Ctrl+Left/Right moves to the next visible column. Clicking the icon
 * beside the box cycles the match mode. One shared handler hides the box on navigation keys, focus
 * loss, header clicks and column layout changes.
 */
using System;
using System.Windows.Forms;
using Xceed.Grid;
using System.Collections;
using GALRIRIX.Common.UI.Grids.Icons;
using System.Drawing;

namespace GALRIRIX.Commons.Grid
{
	public class QuickSearch
	{
		public delegate void SearchChangedEventHandler(int count);
		public event SearchChangedEventHandler SearchChangedEvent;

		public enum TypeSearchEnum{StartsWith, IndexOf, EndsWith}
		public TypeSearchEnum TypeSearch=TypeSearchEnum.IndexOf;

		/// <summary>
		/// Holds the rows highlighted by the last Search, so they can be reset before the next one.
		/// </summary>
		private ArrayList arrSelectedRow = new ArrayList();
		private TextBox txtSearch;
		private PictureBox imgType;
		private GridControl grid;
		private Column colSelected;
		/// <summary>
		/// KeyDown sets this for keys pressed without Ctrl or Alt, so the KeyPress that follows
		/// opens the search. Navigation keys, and keys pressed with Ctrl or Alt, leave it false.
		/// </summary>
		bool IsPressedKey = false;
		ColumnManagerRow rowColumnManager;
		/// <summary>
		/// A single delegate for CloseSearch. It is subscribed to many grid, header and column
		/// events and is also invoked directly.
		/// </summary>
		EventHandler SearchEventHandler;
		ToolTip TooltipInStringSearchType = new ToolTip();

		public QuickSearch()
		{
			// 
			// txtSearch
			// 
			this.txtSearch = new TextBox();
			this.txtSearch.Name="TextBoxSearch";
			this.txtSearch.KeyDown +=new KeyEventHandler(txtSearch_KeyDown);
			this.txtSearch.TextChanged +=new EventHandler(txtSearch_TextChanged);
			this.txtSearch.LostFocus +=new EventHandler(txtSearch_LostFocus);
			this.txtSearch.Visible = false;
			this.txtSearch.AutoSize = false;
			// 
			// imgSerach
			// 
			this.imgType = new PictureBox();
			this.imgType.Name = "TypeImage";
			this.imgType.Visible = false;
			this.imgType.Image = BaseIconList.LoadImage(BaseIconList.IndexOf);
			this.imgType.Click +=new EventHandler(imgType_Click);
			this.imgType.SizeMode = PictureBoxSizeMode.StretchImage;
			this.imgType.BorderStyle = BorderStyle.FixedSingle;
			TooltipInStringSearchType.SetToolTip(this.imgType, "Значение содержит");
			TooltipInStringSearchType.Active = true;
			SearchEventHandler = new EventHandler(CloseSearch);
		}


		/// <summary>
		/// Must be called before the search can open. It wires the grid's key and row events and
		/// hosts the text box and icon inside the grid.
		/// </summary>
		public void Initialize(GridControl grid)
		{
			this.grid = grid;
			grid.KeyDown +=new KeyEventHandler(grid_KeyDown);
			grid.KeyPress +=new KeyPressEventHandler(grid_KeyPress);
			grid.AddingDataRow+=new AddingDataRowEventHandler(grid_AddingDataRow);
			grid.FirstVisibleColumnChanged+=SearchEventHandler;
			grid.Controls.Add (txtSearch);
			grid.Controls.Add (imgType);
		}

		private void SearchValue(string searchText)
		{
			// colSelected is set only by cell_Click, so typing before any data cell has been
			// clicked opens nothing.
			if (grid.CurrentRow is GroupManagerRow || colSelected == null)
				return;
			rowColumnManager=grid.FixedHeaderRows[0] as Xceed.Grid.ColumnManagerRow;
			//Добавление handler для столбцов
			foreach(ColumnManagerCell cell in rowColumnManager.Cells)
			{
				// Clicking or hiding a header cell closes the search.
				cell.Click += SearchEventHandler;
				cell.VisibleChanged+=SearchEventHandler;
			}
			//Конец добавления
			ColumnManagerCell cellSelectedColumn;
			if (rowColumnManager != null)
			{
				cellSelectedColumn=(ColumnManagerCell)rowColumnManager.Cells[colSelected.FieldName];
				txtSearch.Size=cellSelectedColumn.Bounds.Size;
				txtSearch.Location = cellSelectedColumn.Bounds.Location;
				// Clearing the text first means TextChanged fires even when searchText equals the
				// old text.
				txtSearch.Text = "";
				txtSearch.Visible = true;
				txtSearch.Focus();
				txtSearch.Text = searchText;
				// The caret goes to the end, so the next keys typed extend the first character.
				txtSearch.SelectionStart=searchText.Length;
				txtSearch.SelectionLength = 0;
				// The box is narrowed by its own height to leave a square for the mode icon. For
				// example, a 100x20 header cell gives an 80-wide box and a 20x20 icon at x+80.
				txtSearch.Width = txtSearch.Width-txtSearch.Height;
				imgType.Size=new Size(txtSearch.Height,txtSearch.Height);
				imgType.Location=txtSearch.Location;
				imgType.Left=txtSearch.Location.X+txtSearch.Width;
				imgType.Visible=true;
			
				// Position comes from header bounds only once, so any width or order change of a
				// column closes the box.
				foreach(Column column in grid.Columns)
				{
					column.WidthChanged +=SearchEventHandler;
					column.VisibleIndexChanged+=SearchEventHandler;
				}
			
				Search();
			}
		}


		private void Search()
		{
			ClearHighlight();
			// Earlier highlights are already cleared at this point. Blank or whitespace text then
			// stops here without selecting a row or raising the event.
			if (txtSearch.Text.Trim() == string.Empty)
				return;
			foreach(DataRow dataRow in grid.DataRows)
			{
				Cell cell=dataRow.Cells[colSelected.FieldName];
				string value; 
				// Bool cells are matched against fixed yes/no words. Other cells are matched
				// against their painted text, so formatting affects what matches. Both sides are
				// upper-cased, which makes the match case-insensitive.
				if(!(cell.Value is bool))
					value=dataRow.Cells[colSelected.FieldName].GetTextToPaint().ToUpper();
				else
					value=((bool)cell.Value)?"ДА":"НЕТ";
				switch (TypeSearch)
				{
					case TypeSearchEnum.StartsWith:
						if (value.StartsWith(txtSearch.Text.ToUpper()))
							Highlight(dataRow, true);
						break;
					case TypeSearchEnum.EndsWith:
						if (value.EndsWith(txtSearch.Text.ToUpper()))
							Highlight(dataRow, true);
						break;
					case TypeSearchEnum.IndexOf:
						if (value.IndexOf(txtSearch.Text.ToUpper())!=-1)
							Highlight(dataRow, true);
						break;
				}
			}
			// The earliest match in DataRows order becomes the current, selected and visible row.
			SelectFirstRow();
			if (SearchChangedEvent != null)
				SearchChangedEvent(arrSelectedRow.Count);
		}


		/// <summary>
		/// Removing a highlight sets SystemColors.Window, not the row's previous color.
		/// </summary>
		private void Highlight (DataRow row, bool ishighlight)
		{
			if (!ishighlight)
				row.BackColor = SystemColors.Window;
			else
			{
				row.BackColor = SystemColors.Highlight;
				arrSelectedRow.Add(row);
			}
		}


		private void ClearHighlight()
		{
			foreach (DataRow row in arrSelectedRow)
				Highlight(row, false);
			arrSelectedRow.Clear();
		}


		private void SelectFirstRow()
		{
			if (arrSelectedRow.Count != 0)
			{
				grid.CurrentRow=arrSelectedRow[0] as DataRow;
				grid.SelectedRows.Clear();
				grid.SelectedRows.Add(grid.CurrentRow);
				grid.CurrentRow.BringIntoView();
			}
		}


		/// <summary>
		/// Steps from the current column index by delta and skips invisible columns. If it runs
		/// past either end, the selection stays. Example: with 4 columns, index 1 and column 2
		/// hidden, delta +1 checks 2, then picks 3 and reopens the box there.
		/// </summary>
		private void ChangeSelectedColumn(int delta)
		{
			int index = colSelected.Index;
			index+=delta;
			if(colSelected.GridControl.Columns.Count-1 < index || index < 0)
				return;
			while(!colSelected.GridControl.Columns[index].Visible)
			{
				index+=delta;
				if(colSelected.GridControl.Columns.Count-1 < index || index < 0)
					return;
			}
			colSelected = colSelected.GridControl.Columns[index];
			SearchValue(txtSearch.Text);
		}
		#region EventHandlers
		private void grid_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// The typed character becomes the initial search text.
			if (IsPressedKey)
				SearchValue(e.KeyChar.ToString());
		}


		private void grid_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if (e.Control || e.Alt)
			{
				IsPressedKey = false;
				return;
			}
			switch(e.KeyCode)
			{
				case (Keys.Tab):
				case (Keys.Return):
				case (Keys.Escape):
				case (Keys.Up):
				case (Keys.Down):
					SearchEventHandler.Invoke(null,null);
					break;
				default :
					IsPressedKey = true;
					break;
			}
		}


		/// <summary>
		/// Every cell of each added row gets a click handler, so any cell click can choose the
		/// search column.
		/// </summary>
		private void grid_AddingDataRow(object sender, AddingDataRowEventArgs e)
		{
			foreach (DataCell cell in e.DataRow.Cells)
			{
				cell.Click += new EventHandler(cell_Click);
			}
		}


		private void cell_Click(object sender, System.EventArgs e)
		{
			SearchEventHandler.Invoke(null,null);
			// A click on a bool column closes the search but keeps the previous column selected.
			if ((sender as Cell).ParentColumn.DataType == typeof(bool))
				return;
			grid.CurrentColumn = (sender as Cell).ParentColumn;
			colSelected = (sender as Cell).ParentColumn;
		}

		/// <summary>
		/// Ignores its arguments, so it can be invoked with nulls. Highlights stay in place until
		/// the next Search.
		/// </summary>
		private void CloseSearch(object sender, System.EventArgs e)
		{
			IsPressedKey = false;
			txtSearch.Visible = false;
			imgType.Visible = false;
			grid.Focus();
		}

		private void txtSearch_LostFocus(object sender, System.EventArgs e)
		{
			SearchEventHandler.Invoke(null,null);
		}

		private void txtSearch_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch(e.KeyCode)
			{
				case (Keys.Return):
				case (Keys.Escape):
				case Keys.Up:
				case Keys.Down:
					SearchEventHandler.Invoke(null,null);
					break;
				case Keys.Right:
					break;
			}
			#region ctrl+Right/Left - select next visible column
			// Ctrl+Left/Right moves the search to the neighbouring visible column and keeps the
			// current text.
			if(e.Control)
				switch(e.KeyCode)
				{
					case Keys.Left:
						ChangeSelectedColumn(-1);
						break;
					case Keys.Right:
						ChangeSelectedColumn(1);
						break;
				}
			#endregion

		}


		private void txtSearch_TextChanged(object sender, System.EventArgs e)
		{
			Search();
		}

		private void imgType_Click(object sender, System.EventArgs e)
		{
			// Cycles the mode IndexOf to EndsWith to StartsWith to IndexOf, updates the icon and
			// tooltip, then reruns the search.
			switch (TypeSearch)
			{
				case TypeSearchEnum.StartsWith:
					imgType.Image = BaseIconList.LoadImage(BaseIconList.IndexOf);
					TooltipInStringSearchType.SetToolTip(this.imgType, "Значение содержит");
					TypeSearch = TypeSearchEnum.IndexOf;
					break;
				case TypeSearchEnum.IndexOf:
					imgType.Image = BaseIconList.LoadImage(BaseIconList.EndsWith);
					TooltipInStringSearchType.SetToolTip(this.imgType, "Значение заканчивается на ");
					TypeSearch = TypeSearchEnum.EndsWith;
					break;
				case TypeSearchEnum.EndsWith:
					imgType.Image = BaseIconList.LoadImage(BaseIconList.StartsWith);
					TooltipInStringSearchType.SetToolTip(this.imgType, "Значение начинается на ");
					TypeSearch = TypeSearchEnum.StartsWith;
					break;
			}
			SearchValue(txtSearch.Text);
		}

		#endregion


	}
}
