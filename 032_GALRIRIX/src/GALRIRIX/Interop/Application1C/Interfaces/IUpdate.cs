namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Rebinds a wrapper to a new object of the platform and returns the wrapper.
	/// </summary>
	public interface IUpdate
	{
		object Update(object obj);
	}
}
