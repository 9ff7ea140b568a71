namespace GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces
{
	/// <summary>
	/// Metadata of one enumeration value.
	/// </summary>
	public interface IMetadataItemEnum
	{
		string Identifier();
		string Description();
		string Present();
	}
}
