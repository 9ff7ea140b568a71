/*
 * Pairs a field name with a value of any type.
 */
namespace GALRIRIX.SyncData
{
    public class FieldValue
    {
        public string Field { get; set; }

        public object Value { get; set; }

        public FieldValue(string field, object value)
        {
            Field = field;
            Value = value;
        }

        public override string ToString()
        {
            // Returns only the name, so the value never shows in text.
            return Field;
        }
    }
}
