namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Query (запрос) of the 1C platform.
	/// </summary>
	public interface IQuery
	{
		void SetParameter(string name, object parameter);
		string Text{get;set;}
		object Execute();
	}
}
