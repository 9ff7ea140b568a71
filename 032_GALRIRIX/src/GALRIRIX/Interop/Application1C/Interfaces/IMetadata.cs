namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Metadata root of the 1C configuration.
	/// </summary>
	public interface IMetadata
	{
		string Identifier();
		string Description();
		string Present();
		bool Selected();
		object Parent();
		string FullIdentifier();
		object GetMetadataEnum(string Identifier);
		object GetMetadataEnum(int ID);
		Objects.CatalogCollection CreateReferences();
	}
}
