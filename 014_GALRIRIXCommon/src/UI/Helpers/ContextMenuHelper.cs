/*
 * Declares a class with only a public constructor and no state or behavior.
 */
using System.Windows.Forms;
using Xceed.SmartUI.Controls.ExplorerTaskPane;
using Xceed.SmartUI.Controls.MenuBar;
using GALRIRIX.Common.UI.Base;

namespace GALRIRIX.Common.UI.Helpers
{
	/// <summary>
	/// Summary description for ContextMenuHelper.
	/// </summary>
	public class ContextMenuHelper
	{
		public ContextMenuHelper ()
		{
		}
	}
}
