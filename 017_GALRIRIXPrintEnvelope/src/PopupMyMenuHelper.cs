/*
 * Shows the popup of saved entries, each a two-line item sized from the edit button's width, at a
 * given point or the cursor. It shifts 13 rather than 3 pixels left: a 100 by 20 item with zero
 * margins at (500, 300) lands at (387, 277). Nothing is shown when actions is null.
 */
using System.Windows.Forms;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Данный класс отвечает за формирования меню с предварительно сохраненными профилями
	/// и обработка связанных с этим событий
	/// </summary>
	public class PopupMyMenuHelper : MyMenuHelper
	{
		public PopupMyMenuHelper(Data[] actions, ToolBarButton btnEdit)
			: base(actions, btnEdit)
		{ }

		public PopupMyMenuHelper(Data[] actions, ToolBarButton btnEdit, EditData delegateEditData)
			: base(actions, btnEdit, delegateEditData)
		{ }

		public void ShowPopupMenu(System.Drawing.Point point)
		{
			if (actions == null)
			{
				return;
			}

			PopupMenuItem popItem = new PopupMenuItem();
			_PopulateMyMenuItem(popItem, actions);

			SmartMenuBar smartMenuBar = new SmartMenuBar();
			smartMenuBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
			smartMenuBar.Items.Add(popItem);

			smartMenuBar.Dock = DockStyle.None;

			int x = -popItem.Bounds.Width - smartMenuBar.Items.Margins.Left - 13;
			int y = -popItem.Bounds.Height - smartMenuBar.Items.Margins.Top - 3;
			point.Offset(x, y);
			smartMenuBar.Location = point;
			// Makes the bar as wide as the edit button its items were sized from.
			smartMenuBar.SetBounds(point.X, point.Y, this.btnEdit.Rectangle.Width, smartMenuBar.Height);

			//  Открыть контекстные меню

			if (popItem.HasDropDown)
			{
				popItem.OpenDropDown();
			}
		}

		public void ShowPopupMenu()
		{
			ShowPopupMenu(Cursor.Position);
		}
	}
}
