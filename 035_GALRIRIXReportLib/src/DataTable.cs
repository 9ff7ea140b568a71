/*
 * Holds a grid of CellRow items, row by row, and a column count that MSWordEditor uses to size the
 * Word table it builds.
 */
using System.Collections.Generic;
namespace GALRIRIX.ReportLib
{
	public class DataTable
	{
		private List<List<CellRow>> rows;
		private int columns;

		public List<List<CellRow>> Rows
		{
			get {  return rows;  }
			set	{  rows = value;  }
		}
		
	     public int Columns
	     {
			get {  return columns;  }
			set	{  columns = value;  }
	     }

		public DataTable()
		{
			Rows = new List<List<CellRow>>();
		}
	}
}
