/*
 * Declares one enumeration's metadata; ItemList accepts a string identifier or an integer ID.
 */
namespace GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces
{
	/// <summary>
	/// Metadata of one enumeration.
	/// </summary>
	public interface IMetadataEnum
	{
		string Identifier();
		string Description();
		string Present();
		string Synonym();
		double Count();
		object ItemList(string Identifier);
		object ItemList(int ID);
	}
}
