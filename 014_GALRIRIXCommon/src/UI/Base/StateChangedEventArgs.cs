using System;

namespace GALRIRIX.Common.UI.Base
{
	/// <summary>
	/// Аргументы события изменения состояния
	/// </summary>
	public class StateChangedEventArgs : EventArgs
	{
		/// <summary>
		/// Both values are set only in the constructors, so the args are read-only afterwards.
		/// </summary>
		private string m_Key;
		private object m_Args;

		/// <summary>
		/// Аргументы с ключом изменения
		/// </summary>
		/// <param name="key"></param>
		public StateChangedEventArgs(string key)
		{
			// With this constructor, Args stays null.
			m_Key = key;
		}

		/// <summary>
		/// Аргументы с ключом изменения и дополнительными данными
		/// </summary>
		/// <param name="key"></param>
		/// <param name="args"></param>
		public StateChangedEventArgs(string key, object args)
		{
			m_Key = key;
			m_Args = args;
		}

		/// <summary>
		/// Ключ изменения
		/// </summary>
		public string Key
		{
			get { return m_Key; }
		}

		/// <summary>
		/// Дополнительные данные
		/// </summary>
		public object Args
		{
			get { return m_Args; }
		}
	}
}
