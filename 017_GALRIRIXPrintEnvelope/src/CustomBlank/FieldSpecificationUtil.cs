/*
 * Indexes a page's field specifications by upper-cased name, so the drawing code can look fields
 * up without regard to case.
 */
using System;
using System.Collections;

using System.Xml.Serialization;
using GALRIRIX.Common.Plugable;
using GALRIRIX.Common;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class FieldSpecificationUtil
    {
        public static Hashtable PrepareHash(IEnumerable fields)
        {
            Hashtable hash = new Hashtable();
            foreach (IFieldSpecification fSpec in fields)
            {
                // Hashtable.Add throws ArgumentException when two field names are equal once
                // upper-cased.
                hash.Add(fSpec.Name.ToUpper(), fSpec);
            }
            return hash;
        }

    }
}
