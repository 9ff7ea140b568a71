/*
 * Adapts Subjects.LengthFieldsChecker to the import IChecker interface. It casts the item to
 * ISubject, gets the names of the truncated fields and adds at most one warning string for the
 * item. The warnings list is created only when something was cut, so a caller's null list stays
 * null when there is nothing to report.
 */
using System.Collections;
using System.Text;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Smart
{
    /// <summary>
    /// Adapter that runs the length checker on a counterparty and turns the names of cut fields
    /// into one readable warning.
    /// </summary>
    public class LengthFieldsChecker : IChecker
    {
        public Subjects.LengthFieldsChecker m_Checker;

        public LengthFieldsChecker(Subjects.LengthFieldsChecker checker)
        {
            m_Checker = checker;
        }

        public void Check(IEconomicItem em, ref ArrayList warnings)
        {
            ArrayList cut_fields = null;
            // The inner checker reports through cut_fields. If the list is still null afterwards,
            // no warning is added.
            m_Checker.Check((ISubject)em, ref cut_fields);
            if (cut_fields == null) return;
            if (warnings == null)
                warnings = new ArrayList();
            // One field gives the singular text, e.g. поле "ИНН" обрезано. Several give the plural
            // with quoted names joined by commas, e.g. поля "A", "B" обрезаны.
            if (cut_fields.Count == 1)
            {
                warnings.Add(string.Format("{0}: поле \"{1}\" обрезано, так как превышает максимально допустимую длину", SubjectUtil.NameForList((ISubject)em), cut_fields[0]));
                return;
            }
            StringBuilder sb = new StringBuilder();
            sb.Append(SubjectUtil.NameForList((ISubject)em));
            sb.Append(": поля ");
            for (int i = 0; i < cut_fields.Count; i++)
            {
                if (i > 0) sb.Append(", ");
                sb.Append("\"").Append(cut_fields[i]).Append("\"");
            }
            sb.Append(" обрезаны, так как превышают максимально допустимую длину");
            warnings.Add(sb.ToString());
        }
    }
}
