/*
 * Defines the metadata wrappers. BaseMetadata reads the identifier, description and presentation
 * through BaseObject's reflection, and Metadata adds methods of the 1C metadata object.
 * CreateReferences returns the catalogs collection, either reusing a child registered under a
 * fixed local name or creating and binding a new one.
 */
using GALRIRIX.Interop.Application1C.Interfaces;
namespace GALRIRIX.Interop.Application1C.Objects.MetadataObject
{
	/// <summary>
	/// Summary description for BaseMetadata.
	/// </summary>
	public abstract class BaseMetadata : BaseObject
	{
		protected BaseMetadata( object parent ) : base( parent ) {}


		public virtual string Identifier()
		{
			return (string)GetProperty( "Identifier" );
		}

		public virtual string Description()
		{
			return (string)GetProperty( "Description" );
		}

		public virtual string Present()
		{
			return (string)InvokeMethod( "Present" );
		}

	}
}

namespace GALRIRIX.Interop.Application1C.Objects
{
	using MetadataObject;

	public class Metadata : BaseMetadata, IMetadata
	{
		#region Constructors
		public Metadata(object parent) : base(parent) {}
		public Metadata(string localName, object parent) : base(parent) { _localName = localName; }
		#endregion

		#region IMetadata Members

		public bool Selected()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Selected"));
		}

		public object Parent()
		{
			return InvokeMethod("Parent");
		}

		public string FullIdentifier()
		{
			return (string)InvokeMethod("FullIdentifier");
		}

		public object GetMetadataEnum(string Identifier)
		{
			// Both GetMetadataEnum overloads call the same 1C method, one by identifier and one by
			// number.
			return InvokeMethod("Enum", Identifier);
		}		

		public object GetMetadataEnum(int ID)
		{
			return InvokeMethod("Enum", ID);
		}


        public CatalogCollection CreateReferences()
        {
            // This fixed local name is the key GetChild searches for, which keeps a single
            // collection wrapper per Metadata object.
            string localName = string.Format("{0}.{1}", "Метаданные", "Справочники");
            CatalogCollection catalogs = GetChild( localName ) as CatalogCollection;
            if(catalogs == null)
            {
                // The constructor registers the new collection as a child of this object, which is
                // what lets GetChild find it on the next call.
                catalogs = new CatalogCollection(localName, this);
                catalogs.Update(GetProperty("Справочники"));
            }
            return catalogs;
        }
		#endregion
	}
}
