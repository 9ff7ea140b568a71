using System;
using System.Collections;

namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Однадействие Меню/ТулБара
	/// </summary>
	public class Action
	{
		/// <summary>
		/// Комманда. Контроллер получает комманду в DoCommand
		/// </summary>
		public string		Command	= string.Empty;
		/// <summary>
		/// ПубличноеНаименование
		/// </summary>
		public string		Title	= string.Empty;
		/// <summary>
		/// Имя файла с изображением ПабЗн В_Знач_Перечисления_иконок_Приложения
		/// </summary>
		public string		ImageName = string.Empty;
		/// <summary>
		/// Тип действия ПабЗн В_Знач_Типы_действий
		/// </summary>
		public ActionTypes	ActionType= ActionTypes.Default;
		/// <summary>
		/// Сочетание клавиш пользователя
		/// </summary>
		public System.Windows.Forms.Shortcut ShortCut;
		/// <summary>
		/// Подменю
		/// </summary>
		public System.Collections.ArrayList SubActions = new ArrayList();
		/// <summary>
		/// Массив подменю
		/// </summary>
		public Action[]	PrSubAction
		{
			// Builds a new array on each call. Reordering the array does not change SubActions,
			// but the Action objects inside are shared.
			get
			{
				// SubActions is a public ArrayList. Any element that is not an Action makes this
				// cast throw InvalidCastException.
				return (Action[])SubActions.ToArray(typeof(Action));
			}
		}

		/// <summary>
		/// <see cref="Action" />
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		public Action(string command)
			: this(command, string.Empty, string.Empty, ActionTypes.Default, null)
		{
		}

		/// <summary>
		/// <see cref="Action" />
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		/// <param name="title">ПубличноеНаименование</param>
		public Action(string command, string title)
			: this(command, title, string.Empty, ActionTypes.Default, null)
		{
		}

		/// <summary>
		/// <see cref="Action" />
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		/// <param name="title">ПубличноеНаименование</param>
		/// <param name="imageName">Имя файла с изображением</param>
		public Action(string command, string title, string imageName)
			: this(command, title, imageName, ActionTypes.Default, null)
		{
		}

		/// <summary>
		/// Плюс сочетание клавиш пользователя
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		/// <param name="title">ПубличноеНаименование</param>
		/// <param name="imageName">Имя файла с изображением</param>
		/// <param name="shortcut">Сочетание клавиш пользователя</param>
		public Action(string command, string title, string imageName, System.Windows.Forms.Shortcut shortcut)
			: this(command, title, imageName, ActionTypes.Default, null)
		{
			// Set after chaining because the full constructor has no shortcut parameter. Every
			// other constructor leaves ShortCut at its default value, Shortcut.None.
			ShortCut = shortcut;
		}


		/// <summary>
		/// Плюс тип действия
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		/// <param name="title">ПубличноеНаименование</param>
		/// <param name="imageName">Имя файла с изображением</param>
		/// <param name="actionType">Тип действия</param>
		public Action(string command, string title, string imageName, ActionTypes actionType)
			: this(command, title, imageName, actionType, null)
		{
		}

		/// <summary>
		/// Плюс подменю
		/// </summary>
		/// <param name="command">Комманда контроллеру</param>
		/// <param name="title">ПубличноеНаименование</param>
		/// <param name="imageName">Имя файла с изображением</param>
		/// <param name="actionType">Тип действия</param>
		/// <param name="subActions">Подменю</param>
		public Action(string command, string title, string imageName, ActionTypes actionType, Action[] subActions)
		{
			Command	  = command;
			Title	  = title;
			ImageName = imageName;
			ActionType= actionType;
			// With null the submenu stays an empty list. The array's elements are added to the
			// list, and the array itself is not kept.
			if (subActions != null)
				SubActions.AddRange(subActions);
		}

		/// <summary>
		/// Публичное наименование
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Title is the text shown when an Action is listed. With Action(string command) it is
			// an empty string.
			return Title;
		}

	}
}
