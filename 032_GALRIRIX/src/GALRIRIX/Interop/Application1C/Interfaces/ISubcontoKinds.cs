namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// The set of subconto kinds.
	/// </summary>
	public interface ISubcontoKinds
	{
		int Count();
		ISubcontoKind ValueByIndex(int index);
		ISubcontoKind ValueByIdentifier(string identifier);
	}
}
