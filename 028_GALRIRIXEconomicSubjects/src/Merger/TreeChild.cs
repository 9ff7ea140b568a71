/*
 * One step of a SubTypeFieldSpecifier path: a property name, an optional list index, the IsNull
 * default used to fill gaps, and whether the final value is parsed rather than stored as text.
 */
using System;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class TreeChild : ITreeChild
    {
        public string Name { get; private set; }
        public int? Index { get; private set; }
        public object IsNull { get; private set; }
        public bool Nullable { get; private set; }

        public TreeChild ( string name, int? index, object isNull, bool nullable )
        {
            Name = name;
            Index = index;
            IsNull = isNull;
            Nullable = nullable;
        }
    }
}
