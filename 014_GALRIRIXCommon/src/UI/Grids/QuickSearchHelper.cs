/*
 * Searches every cell of an Xceed grid and highlights each data row where any non-null cell's
 * painted text contains the text, ignoring case. The first such row becomes current and scrolls to
 * the top.
 */
using System;
using System.Collections;
using System.Drawing;
using Xceed.Grid;

namespace GALRIRIX.Common.UI.Grids
{
	/// <summary>
	/// Summary description for QuickSearchHelper.
	/// </summary>
	public class QuickSearchHelper
	{
		public QuickSearchHelper()
		{
			
		}

		private static void Reset (Xceed.Grid.GridControl grid, Color BackColor)
		{
			foreach (Row row in grid.DataRows)
			{
				row.BackColor = BackColor;
			}
		}


		public static void QuickSearch (Xceed.Grid.GridControl grid, string text, 
			Color BackColorNormal, Color BackColorHighlight )
		{
			Reset(grid, SystemColors.Window);

			// Empty text only resets the row colors.
			if (text != string.Empty)
			{
				ArrayList arrSelectedRow = new ArrayList();
				foreach (DataRow dataRow in grid.DataRows)
				{
					foreach (Cell cell in dataRow.Cells)
					{
						if(cell.Value!=null)
						{
							if (cell.GetTextToPaint().ToUpper().IndexOf(text.ToUpper())!=-1)
							{
								dataRow.BackColor = System.Drawing.SystemColors.Highlight;
								// A row matching in several cells is added once per cell. Only the
								// first entry is used, so the duplicates change nothing.
								arrSelectedRow.Add(dataRow);
							}
						}
					}
				}
				SelectFirstRow(grid, arrSelectedRow);
			}
		}


		private static void SelectFirstRow (Xceed.Grid.GridControl grid, ArrayList rows)
		{
			if (rows.Count > 0)
			{
				grid.CurrentRow = (Row)(DataRow)rows[0];
				grid.SelectedRows.Clear();
				grid.SelectedRows.Add(grid.CurrentRow);
				// Scrolls so the first match is the top visible row.
				grid.FirstVisibleRow = grid.CurrentRow;
			}
		}

	}
}
