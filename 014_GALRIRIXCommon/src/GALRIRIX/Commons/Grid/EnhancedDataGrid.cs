/*
 * A DataGrid that ignores mouse moves and presses on row-resize edges. When MultiRowSelect is
 * true, a single left click on a cell selects the whole row. It does this by sending a synthetic
 * left-button press and release to its own window, carrying the current Ctrl and Shift state.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using GALRIRIX.Common;

namespace GALRIRIX.Commons.Grid
{
	/// <summary>
	/// Summary description for EnhancedDataGrid.
	/// </summary>
	public class EnhancedDataGrid:DataGrid
	{
		public bool MultiRowSelect=true;
		public EnhancedDataGrid()
		{

		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			DataGrid.HitTestInfo hit = this.HitTest(new Point(e.X, e.Y));
			if(hit.Type == DataGrid.HitTestType.RowResize)
				return;

			base.OnMouseMove (e);
		}
		protected override void OnMouseDown(MouseEventArgs e)
		{
			DataGrid.HitTestInfo hit = this.HitTest(new Point(e.X, e.Y));
			if(hit.Type == DataGrid.HitTestType.RowResize)
				return;

			// Right clicks, double clicks and clicks outside cells fall through to normal DataGrid
			// handling.
			if (e.Button == MouseButtons.Left && e.Clicks == 1 && hit.Column >= 0 && hit.Row >=0 && MultiRowSelect)
				SelectRow(hit.Row); 
			else
				base.OnMouseDown (e);
		}


		private void SelectRow(int row)
		{
			if (row >= 0)
			{
				Rectangle rBounds = this.GetCellBounds(row, 0);
				// The point lies 2 pixels left of the row's first cell and 2 pixels below its top.
				// The click therefore lands beside the cell instead of in it.
				int lparam = WinAPI.MakeLong(rBounds.Left - 2, rBounds.Top + 2);
				int state = WinAPI.MK_LBUTTON;

				// The Ctrl and Shift flags are copied into the message so that extending or
				// toggling a selection keeps working.
				if (( ModifierKeys & Keys.Control) != 0)
					state += WinAPI.MK_CONTROL;

				if (( ModifierKeys & Keys.Shift) != 0)
					state += WinAPI.MK_SHIFT;

				WinAPI.SendMessage(Handle, WinAPI.WM_LBUTTONDOWN, state, lparam);
				WinAPI.SendMessage(Handle, WinAPI.WM_LBUTTONUP, state, lparam);
			}
		}
	}
}
