namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Subconto value of an account.
	/// </summary>
	public interface ISubconto : IBaseObject
	{
		string Description{get;}
		string Code{get;}
		bool IsGroup();
	}
}
