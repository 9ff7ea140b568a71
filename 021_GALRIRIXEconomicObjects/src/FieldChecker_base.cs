/*
 * Trims a string to MaxLength and records the field name in cut_fields when it cuts. Null comes
 * back as an empty string and is not recorded. The list is created only on the first cut.
 */
using System.Collections.Generic;
using System.Collections;

namespace GALRIRIX.Economic.Objects
{
    public class FieldChecker_base
    {
        protected static string FixLengthField(string text, string name, int MaxLength, ref ArrayList cut_fields)
        {
            if (text == null)
                return string.Empty;
            if (text.Length <= MaxLength)
                return text;

            if (cut_fields == null)
                cut_fields = new ArrayList();

            cut_fields.Add(name);

            // Example: a 12-character text with MaxLength 10 removes 2 characters starting at
            // index 10 and keeps the first 10.
            return text.Remove(MaxLength, text.Length - MaxLength);
        }
    }
}
