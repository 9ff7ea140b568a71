namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Subconto kind (вид субконто).
	/// </summary>
	public interface ISubcontoKind : IBaseObject
	{
		bool Selected();
		int Number();
		string SubcontoType();
		string Identifier();
	}
}
