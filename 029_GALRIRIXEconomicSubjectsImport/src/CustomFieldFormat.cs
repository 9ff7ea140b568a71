/*
 * Writes a cell's trimmed text into the item's custom fields under this parser's name, at most
 * once per name.
 */
using System;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class CustomFieldFormat : CustomFieldFormatBase
    {
        public CustomFieldFormat()
        {
        }

        public CustomFieldFormat(string name)
            : base(name)
        {
            _name = name;
        }

        /// <summary>
        /// Items that do not implement ICustomFields are left untouched. If a field with the same
        /// name already exists, the method returns without change, so the first value stored for a
        /// name wins. txt must not be null, because Trim is called on it.
        /// </summary>
        public override void ParseToItem(string txt, IEconomicItem em)
        {
            ICustomFields custom_fields = em as ICustomFields;

            if (custom_fields != null)
            {
                foreach (ICustomField field in custom_fields.CustomFields)
                {
                    if (field.Name == _name)
                        return;
                }
                custom_fields.CustomFields.Add(new CustomField(_name, txt.Trim()));
            }
        }

        /// <summary>
        /// Shared default instance; Predefined.StaticFindParserById returns a separate new instance
        /// for 'G' instead of this one.
        /// </summary>
        public static CustomFieldFormat Instance = new CustomFieldFormat();
    }
}
