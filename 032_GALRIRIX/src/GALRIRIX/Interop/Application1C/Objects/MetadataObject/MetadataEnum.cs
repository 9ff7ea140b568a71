/*
 * Wraps 1C enumeration metadata through BaseMetadata; MetadataItemEnum adds nothing beyond the
 * base members.
 */
namespace GALRIRIX.Interop.Application1C.Objects.MetadataObject
{
	using GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces;

	/// <summary>
	/// Summary description for MetadataEnum.
	/// </summary>
	public class MetadataEnum : BaseMetadata, IMetadataEnum
	{
		#region Constructors
		public MetadataEnum(object parent) : base(parent) {}
		#endregion

		#region IMetadataEnum Members
		public string Synonym()
		{
			return (string)InvokeMethod("Synonym");
		}

		public double Count()
		{
			// Calls the 1C method named Value with no arguments, the same name ItemList uses with
			// a key; the result must be a boxed double.
			return (double)InvokeMethod("Value");
		}

		public object ItemList( string Identifier )
		{
			return InvokeMethod("Value", Identifier);
		}

		public object ItemList( int ID )
		{
			return InvokeMethod("Value", ID);
		}


		#endregion
	}

	/// <summary>
	/// Summary description for MetadataItemEnum.
	/// </summary>
	public class MetadataItemEnum : BaseMetadata, IMetadataItemEnum
	{
		#region Constructors
		public MetadataItemEnum(object parent) : base(parent) {}
		#endregion
	}
}
