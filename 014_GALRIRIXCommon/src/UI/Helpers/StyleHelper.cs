/*
 * Chooses a theme resource assembly for Xceed grids and SmartUI controls from the Windows version
 * and the active visual style, then applies it. GetAssemblyVista loads the Silver assembly from
 * the executing assembly's folder in two cases. On Vista, any active theme qualifies. On XP, the
 * theme must be non-Luna, or Luna with an unlisted color. Otherwise it returns null, and each
 * ApplyStyleHooks leaves its control unchanged.
 */
using System;
using System.IO;
using System.Reflection;
using Xceed.UI;
using Xceed.SmartUI;
using Xceed.SmartUI.UIStyle;
using System.Text;
using Xceed.SmartUI.Controls.ButtonList;
using Xceed.SmartUI.Controls.CheckedListBox;
using Xceed.SmartUI.Controls.ExplorerBar;
using Xceed.SmartUI.Controls.ExplorerTaskPane;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI.Controls.StatusBar;
using Xceed.SmartUI.Controls.TaskList;
using Xceed.SmartUI.Controls.ToolBar;

using Xceed.Grid;

namespace GALRIRIX.Common.UI.Helpers
{
	/// <summary>
	/// Summary description for StyleHelper.
	/// </summary>
	public class StyleHelper
	{
		protected StyleHelper ()
		{
		}

		public static Assembly GetAssemblyVista()
		{
			// CodeBase is a URI, so it is turned into a local path before taking its directory.
			string path = Path.GetDirectoryName(
				new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
			string theme = "";
			string color = "";
			SystemUtils.WindowsVersion wv = (SystemUtils.WindowsVersion)SystemUtils.GetWindowsVersion();

			switch(wv)
			{
				case SystemUtils.WindowsVersion.WindowsVista:
					GetTheme(ref theme, ref color);
					// An empty theme name makes the method return null.
					if (theme != "")
						return Assembly.LoadFrom(Path.Combine(path, "Xceed.UI.WindowsXP.Silver.dll"));
                    break;
                case SystemUtils.WindowsVersion.WindowsXP:
                    GetTheme(ref theme, ref color);
                    if (theme != "")
                    {
                        // Compared in upper case because GetTheme upper-cases both values. Luna
                        // with METALLIC returns null, while Luna with any unlisted color gets
                        // Silver.
                        if (theme != "Luna.msstyles".ToUpper())
                            return Assembly.LoadFrom(Path.Combine(path, "Xceed.UI.WindowsXP.Silver.dll"));
                        else if (color != "NormalColor".ToUpper() && color != "Metallic".ToUpper() && color != "HomeStead".ToUpper())
                            return Assembly.LoadFrom(Path.Combine(path, "Xceed.UI.WindowsXP.Silver.dll"));
                    }
                    break;
			}
		    return null; 
		}

		public static void GetTheme(ref string theme, ref string color)
		{
			// Each buffer holds 260 characters, and that size is passed with it.
			StringBuilder lpszMsstyle = new StringBuilder(260);
			StringBuilder lpszColor = new StringBuilder(260);
			StringBuilder lpszSize = new StringBuilder(260);
			
			WinAPI.GetCurrentThemeName(lpszMsstyle, 260, lpszColor, 260, lpszSize, 260);
			if(lpszMsstyle.ToString() == "")
				theme = "";
			else 
				theme = Path.GetFileName(lpszMsstyle.ToString()).ToUpper();
			color = lpszColor.ToString().ToUpper();
		}

		public static void ApplyStyleHooks(GridControl grid)
		{
			Assembly assembly = GetAssemblyVista();
			
			if (assembly != null)
			{
				// Grids and checked lists get only the assembly, while toolbars, task panes and
				// status bars are also switched to the WindowsXP style.
				grid.ResourceAssembly = assembly;
			}
		}

		public static void ApplyStyleHooks(SmartCheckedListBox list)
		{
			Assembly assembly = GetAssemblyVista();
			if (assembly != null)
				list.UIStyleResourceAssembly = assembly;
		}


		public static void ApplyStyleHooks(SmartToolBar toolBar)
		{
			Assembly assembly = GetAssemblyVista();
			if (assembly != null)
			{
				toolBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.WindowsXP;
				toolBar.UIStyleResourceAssembly = assembly;
			}
		}

		public static void ApplyStyleHooks(SmartExplorerTaskPane xceedExplorer)
		{
			Assembly assembly = GetAssemblyVista();
			if (assembly != null)
			{
				xceedExplorer.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.WindowsXP;
				xceedExplorer.UIStyleResourceAssembly = assembly;
			}
		}

		public static void ApplyStyleHooks(SmartStatusBar statusBar)
		{
			Assembly assembly = GetAssemblyVista();
			if (assembly != null)
			{
				statusBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.WindowsXP;
				statusBar.UIStyleResourceAssembly = assembly;
			}
		}
	}
}
