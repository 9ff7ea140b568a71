using System.Drawing;
using System.Windows.Forms;

namespace GALRIRIX.Commons.Grid
{
	/// <summary>
	/// Text column that paints a selected row's cell in the selection colours, so the whole row
	/// reads as selected, and is never put in edit mode.
	/// </summary>
	public class FullRowSelectionTextColumn : DataGridTextBoxColumn
	{
		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
		}

		protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			if (DataGridTableStyle != null && DataGridTableStyle.DataGrid != null && DataGridTableStyle.DataGrid.IsSelected(rowNum))
			{
				backBrush = new SolidBrush(DataGridTableStyle.SelectionBackColor);
				foreBrush = new SolidBrush(DataGridTableStyle.SelectionForeColor);
			}
			base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
		}
	}

	/// <summary>
	/// Bool column painted like FullRowSelectionTextColumn.
	/// </summary>
	public class FullRowSelectionBoolColumn : DataGridBoolColumn
	{
		protected override void Edit(CurrencyManager source, int rowNum, Rectangle bounds, bool readOnly, string instantText, bool cellIsVisible)
		{
		}

		protected override void Paint(Graphics g, Rectangle bounds, CurrencyManager source, int rowNum, Brush backBrush, Brush foreBrush, bool alignToRight)
		{
			if (DataGridTableStyle != null && DataGridTableStyle.DataGrid != null && DataGridTableStyle.DataGrid.IsSelected(rowNum))
			{
				backBrush = new SolidBrush(DataGridTableStyle.SelectionBackColor);
				foreBrush = new SolidBrush(DataGridTableStyle.SelectionForeColor);
			}
			base.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight);
		}
	}
}
