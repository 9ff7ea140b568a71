/*
 * Captures a grid, its visible columns sorted by visible index and a landscape flag, as the
 * context row elements read when they evaluate.
 */
using System.Collections ;
using Xceed.Grid ;

namespace GALRIRIX.Common.Reports
{
	/// <summary>
	/// Enviroment to fill in Reports
	/// </summary>
	public class CGridContext
	{
		public Xceed.Grid.GridControl grid;
		public System.Collections.SortedList visColumns;
		public bool isLandscapePage;
		public CGridContext(Xceed.Grid.GridControl _grid)
		{
			this.Initialize(_grid);
		}
		public CGridContext(Xceed.Grid.GridControl _grid, bool landscapepage)
		{
			this.Initialize(_grid);
			this.isLandscapePage = landscapepage;
		}
		
		private void Initialize(Xceed.Grid.GridControl _grid)
		{
			grid = _grid;
			// A null grid leaves visColumns null.
			if (grid != null)
			{
				this.visColumns = new SortedList();
				foreach(Column tgc in this.grid.Columns)
				{
					if (tgc.Visible)
					{
						// SortedList.Add throws on a duplicate key, so no two visible columns may
						// share a visible index.
						this.visColumns.Add(tgc.VisibleIndex,tgc);
					}
				}
			}
		}
	}
}
