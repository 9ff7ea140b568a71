using System.Collections;

namespace GALRIRIX.Economic.Objects
{
    public class LengthFieldsChecker : FieldChecker_base
    {

        public LengthFieldsChecker()
        {
        }

        public static LengthFieldsChecker CreateForPePro()
        {
            return new LengthFieldsChecker();
        }

        /// <summary>
        /// Adds nothing to cut_fields, so the caller's list stays null and no truncation warning is
        /// raised.
        /// </summary>
        public void Check(IObject em, ref ArrayList cut_fields)
        {
        }
    }
}
