/*
 * Builds or refreshes Word command bar controls from a tree of Action entries. Each control is
 * looked up by its Tag, which holds the entry's command, before one is added, so a second build
 * updates existing controls instead of duplicating them. The public overload fills a command bar
 * and hands each Menu entry's sub-entries to the private popup overload, which recurses for nested
 * menus. Buttons get the controller's Click handler and are recorded in the caller's hashtable,
 * and combo boxes get its Change handler. Empty entries and entries marked EndGroup add hidden
 * placeholder buttons marked BeginGroup.
 */
using System;
using System.Drawing;
using System.Collections;
using Microsoft.Win32;
using System.Reflection;
using Office = Microsoft.Office.Core;
using Word = Microsoft.Office.Interop.Word;
namespace GALRIRIX.ReportLib.OfficeAddin
{
	/// <summary>
	/// Summary description for ToolBarHelper.
	/// </summary>
	public class ToolBarHelper
	{
		private ToolBarHelper() { }
		/// <summary>
		/// Returns the first bar whose Name equals the configured BarName, or null when none does.
		/// </summary>
		public static Office.CommandBar FindBar(Office.CommandBars bars)
		{
			foreach (Office.CommandBar bar in bars)
			{
				if (bar.Name == PluginConfig.TheInstance.BarName) return bar;
			}
			return null;
		}
		/// <summary>
		/// Matches on Tag, which the build methods set to the entry's command; only the direct
		/// children of the given collection are searched, not controls inside popups.
		/// </summary>
		public static Office.CommandBarControl FindControl(string command, IEnumerable controls)
		{
			foreach (Office.CommandBarControl control in controls)
			{
				if ((string)control.Tag == command) return control;
			}
			return null;
		}

		/// <summary>
		/// Entries are handled in list order, so newly created controls are appended in that order
		/// while found controls stay where they are.
		/// </summary>
		public static void CreateCommandBarControl(Office.CommandBar commandBar, BaseWordController controller, ArrayList actions, Hashtable buttons)
		{
			// The static controller is replaced on every call, and the Click and Change
			// subscriptions below bind to it, so it must be set before any entry is processed.
			_Controller = controller;
			foreach (Action action in actions)
			{
				switch (action.ActionType)
				{
					case ActionTypes.Menu:
						// The found control is cast to the kind this entry expects, so an existing
						// control of another kind with the same tag makes the cast throw.
						Office.CommandBarPopup popup = (Office.CommandBarPopup)FindControl(action.Command, commandBar.Controls);
						if (popup == null) popup = (Office.CommandBarPopup)commandBar.Controls.Add(Office.MsoControlType.msoControlPopup,
							System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						// The tag is written so the next build finds this popup by command; its
						// sub-entries are built inside it by the popup overload, and BeginGroup is
						// applied after they exist.
						popup.Tag = action.Command;
						popup.Caption = action.Title;
						CreateCommandBarControl(popup, controller, action.PrSubAction, buttons);
						popup.BeginGroup = action.BeginGroup;
						break;
					case ActionTypes.Icon:
						// Icon-only buttons show no caption text, so the title is also set as the
						// tooltip.
						Office.CommandBarButton control = (Office.CommandBarButton)FindControl(action.Command, commandBar.Controls);
						if (control == null) control = (Office.CommandBarButton)commandBar.Controls.Add(Office.MsoControlType.msoControlButton,
							System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						control.Style = Office.MsoButtonStyle.msoButtonIcon;
						control.Tag = action.Command;
						control.Caption = action.Title;
						control.TooltipText = action.Title;
                        // The resource is loaded once for the test and again for the clipboard.
                        // PasteFace takes the button face from the system clipboard, so the image
                        // is placed there first, replacing whatever it held; a missing image
                        // leaves the current face unchanged.
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            System.Windows.Forms.Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            control.PasteFace();
                        }
                        control.OnAction = PluginConfig.TheInstance.OnAction;
						control.BeginGroup = action.BeginGroup;
						// Removing the same handler first means a rebuild with the same controller
						// does not subscribe it twice.
						control.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						control.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);

						// Hashtable.Add throws on a duplicate key, so the check keeps the first
						// control seen for each command.
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, control);
						break;
					case ActionTypes.IconText:
						Office.CommandBarButton controlImage = (Office.CommandBarButton)FindControl(action.Command, commandBar.Controls);
						if (controlImage == null)
							controlImage = (Office.CommandBarButton)commandBar.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						controlImage.Style = Office.MsoButtonStyle.msoButtonIconAndCaption;
						controlImage.Tag = action.Command;
						controlImage.Caption = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            System.Windows.Forms.Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            controlImage.PasteFace();
                        }
						controlImage.OnAction = PluginConfig.TheInstance.OnAction;
						controlImage.BeginGroup = action.BeginGroup;
						controlImage.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						controlImage.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, controlImage);
						break;
					case ActionTypes.Default:
						Office.CommandBarButton controlDef = (Office.CommandBarButton)FindControl(action.Command, commandBar.Controls);
						if (controlDef == null)
							controlDef = (Office.CommandBarButton)commandBar.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						// Default entries show only their caption and load no image, even if
						// ImageName is set.
						controlDef.Style = Office.MsoButtonStyle.msoButtonCaption;
						controlDef.Tag = action.Command;
						controlDef.Caption = action.Title;
						controlDef.OnAction = PluginConfig.TheInstance.OnAction;
						controlDef.BeginGroup = action.BeginGroup;
						controlDef.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						controlDef.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, controlDef);
						break;
					case ActionTypes.ComboBox:
						Office.CommandBarComboBox controlComboBox = (Office.CommandBarComboBox)FindControl(action.Command, commandBar.Controls);
						if (controlComboBox == null)
						{
							controlComboBox =
								(Office.CommandBarComboBox)commandBar.Controls.Add(Office.MsoControlType.msoControlDropdown, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
							// Items are added only when the combo box is new, so rebuilding does
							// not repeat them. Each item gets its 1-based position, so sub-entries
							// A and B become items 1 and 2. On the bar itself no caption is set,
							// unlike inside a popup.
							foreach (Action subaction in action.SubActions)
							{
								controlComboBox.AddItem(subaction.Title, action.SubActions.IndexOf(subaction) + 1);
							}
						}
						controlComboBox.Style = Office.MsoComboStyle.msoComboLabel;
						controlComboBox.Tag = action.Command;
						controlComboBox.BeginGroup = action.BeginGroup;
						controlComboBox.Change -= new Office._CommandBarComboBoxEvents_ChangeEventHandler(_Controller.Change);
						controlComboBox.Change += new Office._CommandBarComboBoxEvents_ChangeEventHandler(_Controller.Change);
						controlComboBox.DropDownWidth = 150;
						controlComboBox.Width = 250;
						break;
					case ActionTypes.Empty:
						CreateCommandBarEmptyControl(commandBar, action);
						break;

				}
				// The placeholder follows the entry's own control. Its tag is the command plus
				// "Empty", so an Empty entry that is also EndGroup reuses the one just made:
				// command "Sep" yields tag "SepEmpty" both times.
				if (action.EndGroup) CreateCommandBarEmptyControl(commandBar, action);
			}
		}


		/// <summary>
		/// Same per-type handling as the bar overload, but controls go into a popup, sub-entries
		/// arrive as an array, and Checked entries are also handled.
		/// </summary>
		private static void CreateCommandBarControl(Office.CommandBarPopup commandBarPopup, BaseWordController controller, Action[] actions, Hashtable buttons)
		{
			_Controller = controller;
			foreach (Action action in actions)
			{
				switch (action.ActionType)
				{
					case ActionTypes.Menu:
						Office.CommandBarPopup popup = (Office.CommandBarPopup)FindControl(action.Command, commandBarPopup.Controls);
						if (popup == null) popup = (Office.CommandBarPopup)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlPopup,
							System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						popup.Tag = action.Command;
						popup.Caption = action.Title;
						// Nested menus recurse into this same overload, so the depth of popups
						// follows the depth of the Action tree.
						CreateCommandBarControl(popup, controller, action.PrSubAction, buttons);
						popup.BeginGroup = action.BeginGroup;
						break;
					case ActionTypes.Icon:
						Office.CommandBarButton control = (Office.CommandBarButton)FindControl(action.Command, commandBarPopup.Controls);
						if (control == null) control = (Office.CommandBarButton)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						control.Style = Office.MsoButtonStyle.msoButtonIcon;
						control.Tag = action.Command;
						control.Caption = action.Title;
						control.TooltipText = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            System.Windows.Forms.Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            control.PasteFace();
                        }
						control.OnAction = PluginConfig.TheInstance.OnAction;
						control.BeginGroup = action.BeginGroup;
						control.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						control.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, control);
						break;
					case ActionTypes.IconText:
						Office.CommandBarButton controlImage = (Office.CommandBarButton)FindControl(action.Command, commandBarPopup.Controls);
						if (controlImage == null) controlImage = (Office.CommandBarButton)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						controlImage.Style = Office.MsoButtonStyle.msoButtonIconAndCaption;
						controlImage.Tag = action.Command;
						controlImage.Caption = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            System.Windows.Forms.Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            controlImage.PasteFace();
                        }
						controlImage.OnAction = PluginConfig.TheInstance.OnAction;
						controlImage.BeginGroup = action.BeginGroup;
						controlImage.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						controlImage.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, controlImage);
						break;
					case ActionTypes.Default:
						Office.CommandBarButton controlDef = (Office.CommandBarButton)FindControl(action.Command, commandBarPopup.Controls);
						if (controlDef == null)
							controlDef = (Office.CommandBarButton)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						controlDef.Style = Office.MsoButtonStyle.msoButtonCaption;
						controlDef.Tag = action.Command;
						controlDef.Caption = action.Title;
						controlDef.OnAction = PluginConfig.TheInstance.OnAction;
						controlDef.BeginGroup = action.BeginGroup;
						controlDef.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						controlDef.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, controlDef);
						break;
					case ActionTypes.ComboBox:
						Office.CommandBarComboBox controlComboBox = (Office.CommandBarComboBox)FindControl(action.Command, commandBarPopup.Controls);
						if (controlComboBox == null)
						{
							controlComboBox =
								(Office.CommandBarComboBox)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlDropdown, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
							foreach (Action subaction in action.SubActions)
							{
								controlComboBox.AddItem(subaction.Title, action.SubActions.IndexOf(subaction) + 1);
							}
						}
						controlComboBox.Style = Office.MsoComboStyle.msoComboLabel;
						controlComboBox.Tag = action.Command;
						controlComboBox.Caption = action.Title;
						controlComboBox.BeginGroup = action.BeginGroup;
						controlComboBox.Change -= new Office._CommandBarComboBoxEvents_ChangeEventHandler(_Controller.Change);
						controlComboBox.Change += new Office._CommandBarComboBoxEvents_ChangeEventHandler(_Controller.Change);
						controlComboBox.DropDownWidth = 150;
						controlComboBox.Width = 250;
						break;
					case ActionTypes.Checked:
						// Checked entries get a caption-only button with the controller's Click
						// handler; no checked state is set here.
						Office.CommandBarButton checkBox = (Office.CommandBarButton)FindControl(action.Command, commandBarPopup.Controls);
						if (checkBox == null)
							checkBox = (Office.CommandBarButton)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
						checkBox.Style = Office.MsoButtonStyle.msoButtonCaption;
						checkBox.Tag = action.Command;
						checkBox.Caption = action.Title;
						checkBox.OnAction = PluginConfig.TheInstance.OnAction;
						checkBox.BeginGroup = action.BeginGroup;
						checkBox.Click -= new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						checkBox.Click += new Office._CommandBarButtonEvents_ClickEventHandler(_Controller.Click);
						if (!buttons.ContainsKey(action.Command)) buttons.Add(action.Command, checkBox);
						break;
					case ActionTypes.Empty:
						CreateCommandBarEmptyControl(commandBarPopup, action);
						break;

				}
				if (action.EndGroup) CreateCommandBarEmptyControl(commandBarPopup, action);
			}
		}
		/// <summary>
		/// Finds or adds a hidden caption button tagged with the command plus "Empty". Being
		/// invisible, it gets no handler and no buttons entry, only the BeginGroup mark.
		/// </summary>
		private static void CreateCommandBarEmptyControl(Office.CommandBar commandBar, Action action)
		{
			Office.CommandBarButton control = (Office.CommandBarButton)FindControl(action.Command + "Empty", commandBar.Controls);
			if (control == null) control = (Office.CommandBarButton)commandBar.Controls.Add(Office.MsoControlType.msoControlButton,
				System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
			control.Style = Office.MsoButtonStyle.msoButtonCaption;
			control.Tag = action.Command + "Empty";
			control.BeginGroup = true;
			control.Visible = false;
		}
		/// <summary>
		/// Popup counterpart with the same tagging, so placeholders are found again on rebuild.
		/// </summary>
		private static void CreateCommandBarEmptyControl(Office.CommandBarPopup commandBarPopup, Action action)
		{
			Office.CommandBarButton control = (Office.CommandBarButton)FindControl(action.Command + "Empty", commandBarPopup.Controls);
			if (control == null) control = (Office.CommandBarButton)commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton,
				System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value);
			control.Style = Office.MsoButtonStyle.msoButtonCaption;
			control.Tag = action.Command + "Empty";
			control.BeginGroup = true;
			control.Visible = false;
		}
		/// <summary>
		/// Static, so it holds the controller from the most recent build call, whichever bar that
		/// call filled.
		/// </summary>
		private static BaseWordController _Controller = null;
	}
}
