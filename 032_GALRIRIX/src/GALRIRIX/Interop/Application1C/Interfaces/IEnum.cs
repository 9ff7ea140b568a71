namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Enumeration (перечисление) of the 1C platform, or one of its values.
	/// </summary>
	public interface IEnum
	{
		object GetAttrib(string name);
		double Count();
		object ValueByIndex(int index);
		string Kind();
		string KindPresent();
		double Number();
		string Identifier();
		double Selected();
	}
}
