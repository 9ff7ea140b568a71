/*
 * Adapts the basic length checker to IChecker. It runs the check on one economic item and turns
 * the list of cut field names into a single Russian warning line appended to warnings. The
 * warnings list is created only when some field was cut, so a caller passing null gets null back
 * if nothing was trimmed.
 */
using System.Text;
using GALRIRIX.Economic.Import;
using System.Collections;

namespace GALRIRIX.Economic.Objects.Smart
{
    public class LengthFieldsChecker: IChecker
    {
        public Objects.LengthFieldsChecker m_Checker;

        public LengthFieldsChecker(Objects.LengthFieldsChecker checker)
        {
            m_Checker = checker;
        }        

        #region IChecker Members

        /// <summary>
        /// The item is cast to IObject, which throws InvalidCastException for an item that does not
        /// implement it.
        /// </summary>
        public void Check(IEconomicItem em, ref ArrayList warnings)
        {
            ArrayList cut_fields = null;
            m_Checker.Check((IObject)em, ref cut_fields);
            if (cut_fields != null)
            {
                if (warnings == null)
                    warnings = new ArrayList();
                StringBuilder sb = new StringBuilder();
                // One name gives the singular message and returns early. Two or more are joined:
                // names A and B produce the plural prefix, then "A", "B", then the plural suffix.
                if (cut_fields.Count == 1)
                {
                    warnings.Add(string.Format("поле \"{0}\" обрезано, так как превышает максимально допустимую длину", cut_fields[0]));
                    return;
                }
                sb.Append("поля ");
                // br is true only before the first name, so the comma separator goes between names
                // and never before the first one.
                bool br = true;
                foreach (string s in cut_fields)
                {
                    if (!br)
                        sb.Append(", ");                    
                    br = false;
                    sb.Append("\"");
                    sb.Append(s);
                    sb.Append("\"");
                }
                sb.Append(" обрезаны, так как превышают максимально допустимую длину");

                warnings.Add(sb.ToString());
            }
        }

        #endregion
    }
}
