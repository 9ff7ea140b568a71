/*
 * Handles layout, colouring and cell clicks for the FieldTable grid after UpdateGrid has bound it
 * to m_Fields. The pointer column gets 20 pixels and Name its fitted width. The rest is split
 * evenly among whichever of Old, New and Merged are visible, and the SizeChanged handler spreads
 * later width changes over those same columns. Colours come from an IFieldsColorer chosen by
 * m_Decision and the settings, and fonts from SetFontsForRow. Under Merge, clicking a cell copies
 * Old or New into Merged or opens the value editor, after which colours and fonts are applied
 * again.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Xceed.Grid;
using Xceed.UI;
using Xceed.Utils;
using Xceed.Grid.Collections;


namespace GALRIRIX.Merger
{
	/// <summary>
	/// FieldTable part that is just for arranging
	/// </summary>
	public partial class FieldTable
	{
		/// <summary>
		/// Used in UpdateGrid. Sets width of grid columns
		/// </summary>
		protected virtual void AdjustColumnWidths()
		{
			Column pointer = grid.Columns[POINTER_COLNAME];
			pointer.Width = 20;
			
			Column nameCol = grid.Columns["Name"];
			nameCol.Width = nameCol.GetFittedWidth();

			ArrayList columns = CalcColumnsWidthOnFixed();
			
			// Width left for the value columns is the grid width minus Name, the visible pointer,
			// the row selector and another 23 pixels. For example, with a 400 grid, 80 name, 20
			// pointer and 17 selector, 400-80-20-17-23 = 260, giving three columns 86 each or two
			// columns 130 each.
			int NotEmptyColumnsWidth = grid.Width - nameCol.Width - (pointer.Visible ? pointer.Width : 0) - grid.RowSelectorPane.Width - 23;
			int columnWidth = NotEmptyColumnsWidth / columns.Count;

			// If the share is zero or negative because the grid is narrower than its fixed parts,
			// the existing widths are kept.
			if(columnWidth > 0)
			{
				foreach(Column oneColumn in columns)
					oneColumn.Width = columnWidth;
			}
		}
		/// <summary>
		/// Event handlers for clicking on cells
		/// </summary>
		protected virtual void SetEventHandlersForCells()
		{

			// Only the Merge decision attaches click handling, so cells in Add and Ignore do
			// nothing when clicked.
			if(m_Decision == ConflictDecision.Merge)
				foreach(CellRow row in grid.DataRows)
					foreach(Cell cell in row.Cells)
						cell.Click += new EventHandler(CellDoubleClick);
		}
		/// <summary>
		/// Sets color and font for grid, depending on decision.
		/// UpdateGrid must be called before this method.
		/// </summary> 
		public void SetColorAndFontForGrid()
		{


			IFieldsColorer fieldsColorer = ColorMode();

			// Relies on grid row i showing m_Fields.Fields[i], as it does after UpdateGrid binds
			// the grid to that list.
			for(int i = 0; i < m_Fields.Fields.Count; i ++)
			{
				FieldValues fv=(FieldValues)(m_Fields.Fields[i]);
				DataRow dr = grid.DataRows[i];
				((CellRow)dr).Cells["Name"].BackColor = fieldsColorer.NameColor(fv);
				((CellRow)dr).Cells[OLD_COLNAME].ForeColor = fieldsColorer.OldColor(fv);
				((CellRow)dr).Cells[NEW_COLNAME].ForeColor = fieldsColorer.NewColor(fv);
				((CellRow)dr).Cells[POINTER_COLNAME].ForeColor = fieldsColorer.PointerColor(fv);
				((CellRow)dr).Cells[MERGED_COLNAME].ForeColor = fieldsColorer.MergedColor(fv);
			}
			// Fonts are applied in a second pass over all grid rows, after the colours.
			for(int iRow = 0; iRow < grid.DataRows.Count; iRow ++)
			{
				SetFontsForRow(iRow);
			}
		}

		/// <summary>
		/// Under Merge, the colorer depends on whether key fields may be edited. Add has its own
		/// colorer, and Ignore or any other value falls to the default branch.
		/// </summary>
		protected virtual IFieldsColorer ColorMode()
		{
			switch(m_Decision)
			{
				case ConflictDecision.Merge:
				{
				if(!m_Settings.EditKeyFields)
					return new ColorForKeyFieldsWithoutEdit();
				else
					return new MergeTableRowColorer();
				}
				case ConflictDecision.Add:
					return new AddPathResultColorer();
				default:
					return new IgnorePathResultColorer();
			}
		}
		
		
		protected virtual void CellDoubleClick(object sender, System.EventArgs e)
		{
			// The cell is taken from grid.CurrentCell, not from sender.
			Cell cell = grid.CurrentCell;
			DataRow parentRow = (DataRow)cell.ParentRow;
			FieldValues fv=(FieldValues)(m_Fields.Fields[parentRow.Index]);
			string cell_AccessibleName = cell.AccessibleName;
			// A key field that the settings do not allow to be edited, outside Add, responds only
			// to a click on Merged, which opens the editor. Otherwise New or Old copies that value
			// into Merged, and Merged opens the editor. The column is identified by the cell's
			// AccessibleName.
			if(fv.IsKeyField() && !m_Settings.EditKeyFields && m_Decision != ConflictDecision.Add)
			{
				if (cell_AccessibleName == "Merged")
					ResolveValues(fv);
			}
			else
				switch(cell_AccessibleName)
				{
					case "Merged":
						ResolveValues(fv);
						break;
					case "New":
						fv.Merged = fv.New;
						break;
					case "Old":
						fv.Merged = fv.Old;
						break;
				}

			// Refresh shows the new Merged value. Colours and fonts are then recomputed, because
			// they depend on whether Merged equals Old or New.
			grid.Refresh();
			SetColorAndFontForGrid();
		}
		protected virtual void linkDefaultMerge_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// Applies the default merge to every field and then rebuilds the whole grid, whereas
			// single-cell edits only recolour it.
			m_Fields.DefaultMerge();
			UpdateGrid();
		}

		protected virtual void linkEdit_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			Cell cell = grid.CurrentCell;
			// Does nothing when no cell is current.
			if(cell == null)
				return;
			DataRow parentRow = (DataRow)cell.ParentRow;
			FieldValues fv=(FieldValues)(m_Fields.Fields[parentRow.Index]);
			ResolveValues(fv);
			grid.Refresh();
			SetColorAndFontForGrid();
		}

		/// <summary>
		/// adds the named column to the list if it exists and is visible
		/// </summary>
		private void CalcColumnsWidthOnFixed(string name,ArrayList arr)
		{
			Column col = grid.Columns[name];
			if(col != null)
				if(col.Visible)
					arr.Add(col);
		}

		/// <summary>
		/// Returns the visible value columns in the order Old, New, Merged. For example, when New
		/// is hidden and the decision is not Merge, only Old is returned.
		/// </summary>
		private ArrayList CalcColumnsWidthOnFixed()
		{
			ArrayList columns = new ArrayList();
			CalcColumnsWidthOnFixed(OLD_COLNAME,columns);
			CalcColumnsWidthOnFixed(NEW_COLNAME,columns);
			CalcColumnsWidthOnFixed(MERGED_COLNAME,columns);
			return columns;
		}
		/// <summary>
		/// when size changed redraw columns so that the table still seems to fill all space
		/// </summary>
		protected virtual void grid_SizeChanged(object sender, System.EventArgs e)
		{
			int CurrWidth = grid.Width;
			// The change since the last recorded width is split evenly among the visible value
			// columns, and integer division drops the remainder. For example, growing by 50 with
			// three columns adds 16 to each. A column whose width would become negative keeps its
			// current width.
			int Diff = CurrWidth - CurrTableWidth;
			
			ArrayList columns = CalcColumnsWidthOnFixed();
			
			if(columns.Count != 0)
			{
				int dw = Diff / columns.Count;
				foreach(Column col in columns)
				{		
					int ColWidth = col.Width + dw;
					if(ColWidth >= 0)
						if(col.Visible)
							col.Width = ColWidth;
				}
			}
			// Recorded even when no column changed, so the next difference is measured from the
			// current width.
			CurrTableWidth = CurrWidth;
		}
	}
}
