/*
 * Three child field specifiers that each pass the name "Адрес" and a wrapped specifier to
 * AChildFieldSpecifier. Each one picks a different address object from the item it is given: the
 * postal address of a subject, or the legal or real address of a fully addressed item.
 */
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class AddressFieldSpecifier : AChildFieldSpecifier
    {
        public AddressFieldSpecifier ( IFieldSpecifier spec )
            : base ( "Адрес", spec )
        { }

        public override object GetChild ( object o )
        {
            ISubject s = ( ISubject ) o;
            // The object must be both an ISubject and an IPostAddressed, or one of the two casts
            // throws InvalidCastException.
            return ( ( IPostAddressed ) s ).Address;
        }
    }

    public class AddressLegalFieldSpecifier : AChildFieldSpecifier
    {
        public AddressLegalFieldSpecifier ( IFieldSpecifier spec )
            : base ( "Адрес", spec )
        { }

        public override object GetChild ( object o )
        {
            // Unlike the postal variant, this needs only IFullAddressed and not ISubject.
            IFullAddressed iip = ( IFullAddressed ) o;
            return iip.LegalAddress;
        }
    }

    public class AddressRealFieldSpecifier : AChildFieldSpecifier
    {
        public AddressRealFieldSpecifier ( IFieldSpecifier spec )
            : base ( "Адрес", spec )
        { }

        public override object GetChild ( object o )
        {
            IFullAddressed iip = ( IFullAddressed ) o;
            return iip.RealAddress;
        }
    }
}
