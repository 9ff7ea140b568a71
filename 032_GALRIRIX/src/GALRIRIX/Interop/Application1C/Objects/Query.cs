/*
 * Wraps a platform query object: SetParameter binds a named parameter through УстановитьПараметр,
 * Text reads and writes the query text, and Execute runs it through Выполнить and returns the raw
 * result.
 */
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Запрос.
	/// </summary>
	public class Query : BaseObject, IQuery
	{
		#region Constructors and destructor

		public Query(object parent) : base(parent)
		{
		}

		#endregion
	
		#region IQuery Members
	
		public void SetParameter(string name, object parameter)
		{
			InvokeMethod("УстановитьПараметр", name, parameter);
		}

		public string Text
		{
			get
			{
				return (string)GetProperty("Text");
			}
			set
			{
				SetProperty("Text", value);
			}
		}

		public object Execute()
		{
			return InvokeMethod("Выполнить");
		}
		#endregion
	}
}
