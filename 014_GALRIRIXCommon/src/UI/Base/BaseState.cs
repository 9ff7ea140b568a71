namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Состояние вида
	/// </summary>
	public class BaseState : IState
	{
		/// <summary>
		/// Создатель состояния ожидает своего голографического двойника
		/// </summary>
		/// <param name="view"></param>
		public BaseState(IView view)
		{
			// Registers this state in the view, so the view must not be null. The last state
			// created for a view replaces any earlier one.
			view.State = this;
			m_View = view;
		}

		private IView m_View;

		/// <summary>
		/// Событие, что допустим Data или New операция изменила состояние и надо в результате перерисовать интерфейс
		/// </summary>
		public event StateChangedEventHandler StateChanged;

		/// <summary>
		/// Вызывает событие StateChanged
		/// </summary>
		protected void RaiseStateChangedEvent(string key)
		{
			// The null check is needed because raising an event with no subscribers would throw
			// NullReferenceException. Without listeners nothing happens.
			if (StateChanged != null)
				StateChanged(this, new StateChangedEventArgs(key));
		}

		/// <summary>
		/// Вызывает событие StateChanged с аргументом State
		/// </summary>
		protected void RaiseStateChangedEvent(string key, object args)
		{
			if (StateChanged != null)
				StateChanged(this, new StateChangedEventArgs(key, args));
		}

		/// <summary>
		/// доступ к виду состояния
		/// </summary>
		public IView View
		{
			get { return m_View; }
		}

		/// <summary>
		/// С помощью этого проперти мы осуществляем обмен информацией между контроллером и состоянием вида
		/// </summary>
		public object m_ActionArgs;

		/// <summary>
		/// Аргументы команды посетителя реализовано для выполнения команды после проверки корреткности данных
		/// </summary>
		public object ActionArgs
		{
			get
			{
				return m_ActionArgs;
			}
			set
			{
				// The public field m_ActionArgs and this property are the same storage, so writing
				// to either one changes both.
				m_ActionArgs = value;
			}
		}
	}
}
