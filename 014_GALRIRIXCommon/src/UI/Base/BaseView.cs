namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Базовый класс для EditView и ListView
	/// </summary>
	public class BaseView: IView
	{
		/// <summary>
		/// Базовый класс для EditView и ListView
		/// </summary>
		protected IController	p_Controller;

		/// <summary>
		/// Базовый класс для EditView и ListView
		/// </summary>
		protected IState		p_State;
		/// <summary>
		/// Контроллер
		/// </summary>
		public IController		Controller
		{
			get
			{
				return p_Controller;
			}
			set
			{
				// Only stores the value. The BaseController and BaseState constructors assign
				// these, so the view holds whichever was created last.
				p_Controller = value;
			}
		}
		/// <summary>
		/// Состояние
		/// </summary>
		public IState			State{
			get
			{
				return p_State;
			}
			set
			{
				p_State = value;
			}
		}
	}
}
