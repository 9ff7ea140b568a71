namespace GALRIRIX.Common
{
	/// <summary>
	/// Формирователь строки для сообщений о ходе работы.
	/// </summary>
	public class StringMessageBuilder : IMessageBuilder
	{
		private string txt;
		/// <summary>
		/// The text is fixed when the builder is made, so MessageText always returns this same
		/// string.
		/// </summary>
		public StringMessageBuilder(string msg)
		{
			txt = msg;
		}

		public string MessageText
		{
			get
			{
				return txt ;
			}
		}
	}
}
