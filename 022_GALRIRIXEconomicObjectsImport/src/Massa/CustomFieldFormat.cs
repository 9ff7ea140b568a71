/*
 * Adds a cell as a named custom field to items that support custom fields. An existing field with
 * the same name is kept.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
    public class CustomFieldFormat : CustomFieldFormatBase
    {
		public CustomFieldFormat() { }
		public CustomFieldFormat( string name ) : base( name ) { _name = name; }
        public override void ParseToItem( string txt, IEconomicItem em )
        {
            if (em is ICustomFields)
            {
                var ef = em as ICustomFields;
                // Stops at the first field with the same name, so only the first column with a
                // given name is recorded.
                foreach (ICustomField f in ef.CustomFields) if (f.Name == _name) return;
                ef.CustomFields.Add( new CustomField(_name, txt.Trim()) );
			}
        }
	}
}
