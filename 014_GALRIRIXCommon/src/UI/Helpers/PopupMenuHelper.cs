/*
 * Builds an Xceed SmartUI pop-up menu from a tree of Action objects and opens it at a screen
 * point. Each leaf becomes a checked item when the controller reports its command as checked, or a
 * plain item otherwise. The controller also decides whether it is enabled. Actions with
 * sub-actions become nested pop-ups. The first constructor enables icons and routes clicks to
 * controller.DoCommand. The second has no icons and sends clicks to the supplied handler instead.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

using Xceed.SmartUI;
using Xceed.SmartUI.Controls.ExplorerTaskPane;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI.UIStyle;

using GALRIRIX.Common.UI.Base;

using Action = GALRIRIX.Common.UI.Base.Action;
using MenuItem = Xceed.SmartUI.Controls.MenuBar.MenuItem;

namespace GALRIRIX.Common.UI.Helpers
{
	/// <summary>
	/// Summary description for PopupMenuHelper.
	/// </summary>
	public class PopupMenuHelper
	{
		private Action[] actions;
		IController controller;
		Type imageResurce;
		SmartItemClickEventHandler handler;

		public PopupMenuHelper (Action[] actions, IController controller, Type imageResurce)
		{
			this.controller = controller;
			this.actions = actions;
			this.imageResurce = imageResurce;
		}

		public PopupMenuHelper (Action[] actions, IController controller, SmartItemClickEventHandler handler)
		{
			this.handler = handler;
			this.controller = controller;
			this.actions = actions;
		}

		/// <summary>
		/// Recurses through SubActions, so nesting depth follows the Action tree.
		/// </summary>
		private void AddSubActionHelper (MenuItem dropDownMenu, System.Collections.IEnumerable actions)
		{
			foreach (Action action in actions)
			{
				MenuItem itemMenu = null;
				if (action.ActionType == ActionTypes.Separator)
				{
					itemMenu = new SeparatorMenuItem();
				}
				else
				{
					if (action.SubActions.Count == 0)
					{
						if (this.controller.CheckedCommand (action.Command))
						{
							itemMenu = new CheckMenuItem (action.Title);
							(itemMenu as CheckMenuItem).Checked = true;
						}
						else
						{
							itemMenu = new MenuItem (action.Title);
						}
						
						// The Action goes into Tag so the default click handler can read its
						// Command.
						itemMenu.Tag = action;
						itemMenu.Enabled = controller.EnabledCommand (action.Command);
						// A supplied handler replaces the default one, which calls
						// controller.DoCommand.
						itemMenu.Click += handler != null ? handler : new SmartItemClickEventHandler (OnMenuBarItems_Click);
					}
					else
					{
						itemMenu = new PopupMenuItem (action.Title);
						AddSubActionHelper (itemMenu, action.SubActions);
					}

					// Icons are looked up only when an image type was given. A missing resource
					// leaves the item without an image.
					System.Drawing.Image img = imageResurce != null ? ImageHelper.LoadImageFromResurce(imageResurce, action.ImageName) : null;
					
					if(img != null)
						itemMenu.Image = img;
				}

				dropDownMenu.Items.Add (itemMenu);
			}
		}

		public void ShowPopupMenu (Point point)
		{
			if (actions == null) return;

			// An invisible root item whose drop-down holds the top-level actions.
			PopupMenuItem parent = new PopupMenuItem();
			AddSubActionHelper(parent, actions);

			SmartMenuBar menu = new SmartMenuBar();
			menu.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
			menu.Items.Add(parent);
			menu.Dock = DockStyle.None;
			System.Drawing.Rectangle parentItemBounds = parent.Bounds;
			// The menu is shifted left and up by the root item's size plus its margin plus 3. For
			// example, a 40x20 root with margins 2 and 2 gives an offset of (-45, -25), so the
			// drop-down opens near the point.
			int XPlus = -parentItemBounds.Width - menu.Items.Margins.Left - 3;
			parentItemBounds = parent.Bounds;
			point.Offset(XPlus,
				-parentItemBounds.Height - menu.Items.Margins.Top - 3);
			menu.Location = point;

			// With no items added, nothing opens.
			if (parent.HasDropDown)
			{
				parent.OpenDropDown();
			}
		}

		public void ShowPopupMenu ()
		{
			ShowPopupMenu(Cursor.Position);
		}


		private void OnMenuBarItems_Click(object sender, SmartItemClickEventArgs e)
		{
			// The wait cursor is restored in finally even when the command throws.
			Cursor.Current = Cursors.WaitCursor;

			try
			{
				MenuItem item = sender as MenuItem;
				if (item != null)
				{
					this.controller.DoCommand(((Action)item.Tag).Command);
				}
			}
			finally
			{
				Cursor.Current = Cursors.Default;
			}
		}
	}
}
