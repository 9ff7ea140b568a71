/*
 * Shows a popup menu of address entries filled by the base class, placed relative to a screen
 * point or, by default, the cursor. The bar sits left of and above the point by the item's size,
 * the bar margins and 3 pixels: a 100 by 20 item with zero margins at (500, 300) lands at (397,
 * 277). Nothing is shown when actions is null.
 */
using System.Collections;
using System.Windows.Forms;
using Xceed.SmartUI.Controls.MenuBar;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// всплывающее меню: показывает всю структуру
	/// </summary>
	public class PopupMenuHelper : MenuHelper
	{
		public PopupMenuHelper(IList actions, LinkLabel lnkAddress)
			: base(actions, lnkAddress)
		{ }

		public PopupMenuHelper(IList actions, LinkLabel lnkAddress, Xceed.SmartUI.SmartItemClickEventHandler handler)
			: base(actions, lnkAddress, handler)
		{ }

		public void ShowPopupMenu(System.Drawing.Point point)
		{
			if (actions == null)
			{
				return;
			}

			PopupMenuItem popItem = new PopupMenuItem();
			_PopulateMenuItem(popItem, actions);

			SmartMenuBar smartMenuBar = new SmartMenuBar();
			smartMenuBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
			smartMenuBar.Items.Add(popItem);

			smartMenuBar.Dock = DockStyle.None;

			int x = -popItem.Bounds.Width - smartMenuBar.Items.Margins.Left - 3;
			int y = -popItem.Bounds.Height - smartMenuBar.Items.Margins.Top - 3;
			point.Offset(x, y);
			smartMenuBar.Location = point;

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
