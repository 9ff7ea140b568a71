namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Базовый класс контроллера
	/// </summary>
	public class BaseController : IController
	{
		private IView m_View;

		/// <summary>
		/// Создатель контроллера ожидает своего представителя
		/// </summary>
		/// <param name="view"></param>
		public BaseController(IView view)
		{
			m_View = view;
			// Registers this controller in the view, so the view must not be null. A view keeps
			// only the last controller created for it.
			m_View.Controller = this;
		}
		/// <summary>
		/// Доступ к человеку, посредством которого контроллер вгрызается в мир человека (view)
		/// </summary>
		public IView View
		{
			get { return m_View; }
		}

		/// <summary>
		/// Обработка МенюКомманды В_Знач_Комманды_меню
		/// </summary>
		/// <param name="command"></param>
		public virtual void DoCommand(string command)
		{
			// Default for any command a subclass does not handle: a warning instead of an
			// exception.
			Alert.Warning(null, "Комманда " + command + " пока не реализована!");
		}

		/// <summary>
		/// Команда с аргументами: без аргументов выполняется как простая команда
		/// </summary>
		public virtual void DoCommand(string command, object args)
		{
			if (args == null)
				DoCommand(command);
		}

		/// <summary>
		/// См метод CheckedCommand
		/// </summary>
		/// <param name="command"></param>
		/// <returns></returns>
		public virtual bool EnabledCommand(string command)
		{
			// Default: every command is enabled, and also checked, until overridden.
			return true;
		}

		/// <summary>
		/// См метод EnabledCommand
		/// </summary>
		/// <param name="command"></param>
		/// <returns></returns>
		public virtual bool CheckedCommand(string command)
		{
			return true;
		}
	}
}
