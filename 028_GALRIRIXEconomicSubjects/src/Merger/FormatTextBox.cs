/*
 * Holds optional editor settings for SubTypeFieldSpecifier: a length limit, a read-only flag and a
 * validation callback, all fixed at construction. It also provides one ValidationContext shared
 * through a static property.
 */
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public class FormatTextBox : IFormatTextBox
    {
        public int? Length { get; private set; }
        public bool? ReadOnly { get; private set; }
        public ValidateControl ValidateFunc { get; private set; }

        private static ValidationContext m_ValidationContextInstance;
        public static ValidationContext ValidationContextInstance
        {
            get
            {
                // The context is created on first access, and that same instance is then returned
                // to every caller.
                if ( m_ValidationContextInstance == null )
                {
                    m_ValidationContextInstance = new ValidationContext ();
                }
                return m_ValidationContextInstance;
            }
        }

        public FormatTextBox ( int? Length, bool? ReadOnly, ValidateControl validateFunc )
        {
            this.Length = Length;
            this.ReadOnly = ReadOnly;
            this.ValidateFunc = validateFunc;
        }
    }
}
