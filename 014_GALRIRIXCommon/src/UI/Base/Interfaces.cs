namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Представление: держит свой контроллер и состояние
	/// </summary>
	public interface IView
	{
		IController Controller { get; set; }
		IState State { get; set; }
	}

	/// <summary>
	/// Контроллер: выполняет команды меню и говорит, доступны ли они
	/// </summary>
	public interface IController
	{
		IView View { get; }
		void DoCommand(string command);
		void DoCommand(string command, object args);
		bool EnabledCommand(string command);
		bool CheckedCommand(string command);
	}

	/// <summary>
	/// Состояние представления
	/// </summary>
	public interface IState
	{
		IView View { get; }
	}

	public delegate void StateChangedEventHandler(object sender, StateChangedEventArgs e);

	/// <summary>
	/// Тип действия: каким элементом меню или кнопочной панели оно показывается
	/// </summary>
	public enum ActionTypes
	{
		Empty,
		Default,
		Checked,
		Menu,
		MixedTool,
		TextBox,
		ComboBox,
		Separator,
		Search,
		Radio,
		Section,
		SectionChange,
		Login,
		Undo,
		None,
		// The sections' toolbar (ToolBarHelperGARTARO) reads under these names the kinds the actions are made with.
		ToolButton = Default,
		MenuButton = Menu,
		_MENU_ = Menu,
		MixButton = MixedTool,
		CheckButton = Checked,
		CombBox = ComboBox,
		Text = TextBox
	}
}
