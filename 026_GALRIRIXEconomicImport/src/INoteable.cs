/*
 * Declares an object that carries one read-write note string.
 */
namespace GALRIRIX.Economic.Import
{
	public interface INoteable
	{
		string Note { get; set; }
	}
}
