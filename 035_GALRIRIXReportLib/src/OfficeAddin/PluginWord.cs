using System;
using Microsoft.Win32;
using System.Reflection;
using Office = Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
namespace GALRIRIX.ReportLib.OfficeAddin
{
	/// <summary>
	/// Summary description for PluginWord.
	/// </summary>
	public class PluginWord
	{
		private Word.Application m_Application = null;
		public Office.CommandBar APPToolBar = null;
		private BaseWordController fp_BaseController = null;

		public PluginWord(Word.Application word, Type klass)
		{
			m_Application = word;
			// The controller type must have a public constructor that takes a Word.Application and
			// must derive from BaseWordController; otherwise the cast or CreateInstance throws.
			fp_BaseController = (BaseWordController)Activator.CreateInstance(klass, new Object[] { word });
		}
		public void Init()
		{
			UpdateControls();
		}

		/// <summary>
		/// Reuses the existing bar found by name, or creates it. Controls are found by tag, so
		/// running this again updates them rather than adding copies, and their Click and Change
		/// handlers are attached only once.
		/// </summary>
		public void UpdateControls()
		{
			Office.CommandBars bars = m_Application.CommandBars as Office.CommandBars;
			APPToolBar = ToolBarHelper.FindBar(bars);
			if (APPToolBar == null)
			{

				APPToolBar = (Office.CommandBar)bars.Add(PluginConfig.TheInstance.BarKey, Office.MsoBarPosition.msoBarTop, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
				APPToolBar.Name = PluginConfig.TheInstance.BarName;
				APPToolBar.Visible = true;
			}
			ToolBarHelper.CreateCommandBarControl(APPToolBar, fp_BaseController, fp_BaseController.ToolBarActions, fp_BaseController.Buttons);
			// Called after the controls exist and are recorded in Buttons.
			fp_BaseController.InitCheckedGroups();
		}
		public void DeleteBar()
		{
			// The bar is found by BarName, so it is deleted only if that name has not changed
			// since the bar was created.
			Office.CommandBar commandBar = ToolBarHelper.FindBar(m_Application.CommandBars);
			if (commandBar != null)
			{
				commandBar.Visible = false;
				commandBar.Delete();
			}
		}

		public void SetEvents()
		{
		}
	}
}
