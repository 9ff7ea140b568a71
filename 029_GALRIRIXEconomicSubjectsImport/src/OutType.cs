/*
 * String constants used as the Type of cell parsers, grouping them by the kind of item they write
 * to. ColumnFormat's check against the literal "Address" relies on it equalling Address here.
 */
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class OutType : OutTypeBase
    {
        public const string Subject = "Subject";
        public const string NaturalPerson = "NaturalPerson";
        public const string LegalPerson = "LegalPerson";
        public const string Address = "Address";
        public const string FirstName = "FirstName";
        public const string MiddleName = "MiddleName";
        public const string LastName = "LastName";
        public const string Names = "Names";
    }
}
