/*
 * Describes toolbar and menu entries as attributes on types and fields, and builds a tree of them
 * by reflection. Activator reads a type's Action attribute and qualifies its command with a
 * prefix. It then turns each field's Action attribute into a child entry, and recurses into field
 * types that carry one, so commands become dot-joined paths down the tree. Along the way every
 * leaf command is collected in upper case into a caller-supplied list. ToolBarHelper later reads
 * title, command, grouping flags, image name, type and sub-entries to build Office controls.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Resources;
using System.Reflection;
namespace GALRIRIX.ReportLib.OfficeAddin
{
	/// <summary>
	/// Selects the kind of control ToolBarHelper builds for an entry; PopupBox and Separator have
	/// no case there, and Checked is handled only inside popups.
	/// </summary>
	public enum ActionTypes
	{
		Default,
		Empty,
		Icon,
		IconText,
		ComboBox,
		PopupBox,
		Menu,
		Checked,
		Separator
	}
	[AttributeUsage(AttributeTargets.All)]
	public class Action : System.Attribute
	{
		/// <summary>
		/// Copies SubActions into a new typed array on every read; the cast throws if the list
		/// holds anything that is not an Action.
		/// </summary>
		public Action[] PrSubAction
		{
			get
			{
				Action[] subActions = (Action[])SubActions.ToArray(typeof(Action));
				return subActions;
			}
		}
		private string m_Command = string.Empty;
		private string m_Title = string.Empty;
		private string m_ImageName = string.Empty;
		private bool m_BeginGroup = false;
		private bool m_EndGroup = false;
		public ActionTypes ActionType = ActionTypes.Default;
		public ArrayList SubActions = new ArrayList();
		public Action(string title)
		{
			this.Title = title;
		}

		public Action(string title, bool beginGroup)
		{
			Title = title;
			this.BeginGroup = beginGroup;
		}
		public Action(string title, bool beginGroup, bool endGroup)
		{
			Title = title;
			this.BeginGroup = beginGroup;
			this.EndGroup = endGroup;
		}
		public Action(string title, string command)
		{
			this.Title = title;
			this.Command = command;
		}

		public Action(string title, string command, bool beginGroup)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
		}
		public Action(string title, string command, bool beginGroup, bool endGroup)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			EndGroup = endGroup;
		}
		public Action(string title, string command, bool beginGroup, bool endGroup, ActionTypes actionType)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			EndGroup = endGroup;
			this.ActionType = actionType;
		}
		public Action(string title, string command, ActionTypes actionType)
		{
			Title = title;
			Command = command;
			this.ActionType = actionType;
		}
		public Action(string title, string command, bool beginGroup, bool endGroup, string imageName)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			EndGroup = endGroup;
			ImageName = imageName;
		}
		
		public Action(string title, string command, bool beginGroup, bool endGroup, ActionTypes actionType, string imageName)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			EndGroup = endGroup;
			ImageName = imageName;
			ActionType = actionType;
		}
		public Action(string title, string command, bool beginGroup, bool endGroup, Action[] subActions)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			this.EndGroup = endGroup;
			if (subActions != null)
				this.SubActions.AddRange(subActions);
		}
		/// <summary>
		/// Passing sub-entries switches the type to Menu; with null the entry keeps the Default
		/// type.
		/// </summary>
		public Action(string title, string command, bool beginGroup, bool endGroup, Action[] subActions, string imageName)
		{
			Title = title;
			Command = command;
			this.BeginGroup = beginGroup;
			this.EndGroup = endGroup;
			ImageName = imageName;
			if (subActions != null)
			{
				this.SubActions.AddRange(subActions);
				this.ActionType = ActionTypes.Menu;
			}
		}
		/// <summary>
		/// Title and command are both the given name, so ToolBarHelper tags its hidden placeholder
		/// as that name plus "Empty".
		/// </summary>
		public static Action NewSeparator(string name)
		{
			return new Action(name, name, false, false, ActionTypes.Empty);
		}

		#region ToString
		public override string ToString()
		{
			return this.Title;
		}
		#endregion
		public string Command
		{
			get { return this.m_Command; }
			set { this.m_Command = value; }
		}
		public string Title
		{
			get { return this.m_Title; }
			set { this.m_Title = value; }
		}

		public string ImageName
		{
			get { return this.m_ImageName; }
			set { this.m_ImageName = value; }
		}
		public bool BeginGroup
		{
			get { return this.m_BeginGroup; }
			set { this.m_BeginGroup = value; }
		}
		public bool EndGroup
		{
			get { return this.m_EndGroup; }
			set { this.m_EndGroup = value; }
		}
		/// <summary>
		/// Returns null when the type has no Action attribute. Otherwise each public or non-public
		/// instance field adds one child: a field's own Action attribute becomes a leaf, and a
		/// field whose type or a base type carries an Action becomes a nested menu built by
		/// recursion.
		/// </summary>
		public static Action Activator(Type type, string prefix, ArrayList allActions)
		{
			Action mainAction = null;
			object[] objTypeAttributes = type.GetCustomAttributes(typeof(Action), true);
			for (int i = 0; i < objTypeAttributes.Length; i++)
			{
				System.Attribute objTypeAttribute = (System.Attribute)objTypeAttributes[i];
				if (objTypeAttribute is Action)
				{
					mainAction = (Action)objTypeAttribute;
					// If several Action attributes are found, the last one wins. With prefix "App"
					// and attribute command "Report" the command becomes "App.Report", and the
					// entry is forced to Menu.
					mainAction.Command = prefix + "." + mainAction.Command;
					mainAction.ActionType = ActionTypes.Menu;
				}
			}
			if (mainAction == null) return null;
			FieldInfo[] fields = type.GetFields(BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public);
			for (int ifield = 0; ifield < fields.Length; ifield++)
			{
				FieldInfo field = fields[ifield];
				ElementAttribute fieldName = null;
				Action fieldAction = null;
				Object[] objFieldNameAttributes = field.GetCustomAttributes(typeof(ElementAttribute), true);
				if (objFieldNameAttributes.Length > 0)
					fieldName = (ElementAttribute)objFieldNameAttributes[0];
				Object[] objFieldActionAttributes = field.GetCustomAttributes(typeof(Action), true);
				if (objFieldActionAttributes.Length > 0)
					fieldAction = (Action)objFieldActionAttributes[0];
				if (fieldAction != null)
				{
					// An empty command falls back to the field's ElementAttribute name, so a field
					// named "Save" under "App.Report" becomes "App.Report.Save".
					if (fieldName != null && fieldAction.Command == string.Empty)
					{
						fieldAction.Command = fieldName.Name;
					}
					fieldAction.Command = mainAction.Command + "." + fieldAction.Command;
					mainAction.SubActions.Add(fieldAction);
					// Stored once, upper-cased, as "APP.REPORT.SAVE"; only leaf commands are
					// recorded, not nested menu commands.
					if (!allActions.Contains(fieldAction.Command.ToUpper()))
						allActions.Add(fieldAction.Command.ToUpper());

				}
				else
				{
					Type fType = field.FieldType;
					while (fType != null)
					{
						// Stops at the first type in the base chain carrying an Action, passing
						// this menu's command as the prefix so nested paths extend it.
						if (fType.GetCustomAttributes(typeof(Action), true).Length > 0)
						{
							mainAction.SubActions.Add(Activator(fType, mainAction.Command, allActions));
							break;
						}
						fType = fType.BaseType;
					}
				}
			}
			return mainAction;
		}
	}
}
