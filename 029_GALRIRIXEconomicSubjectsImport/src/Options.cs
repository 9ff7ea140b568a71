/*
 * Holds subject-import settings: a checker that decides whether a parsed row is an acceptable
 * private person, and an options set that adds two subject-specific checkboxes to the base list.
 * The added options keep their state in Option objects exposed as bool properties. Copying goes
 * through Load, so each copy owns its own Option instances.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.Xls;
using System.Xml.Serialization;
using System.Linq;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class NaturalPerson_Checker
    {
        public bool ParseTypePerson = true;
        public bool MustHaveFirstName = true;
        public bool MustHaveMiddleName = true;
        public bool MustHaveLastName = true;

        /// <summary>
        /// When ParseTypePerson is set and TypePerson is non-empty, the type alone decides: only a
        /// match with "ЧастноеЛицо" returns true, and the name checks are skipped. string.Compare
        /// is culture-aware and case-sensitive. Otherwise each enabled name rule rejects a null or
        /// empty part. A null TypePerson is not equal to "" and compares unequal, so it returns
        /// false.
        /// </summary>
        public bool IsRightNaturalPerson(string TypePerson, Subjects.INaturalPerson np)
        {
            if (this.ParseTypePerson)
                if (TypePerson != "")
                    return string.Compare(TypePerson, "ЧастноеЛицо") == 0;
            if (this.MustHaveFirstName)
                if (np.FirstName == null || np.FirstName == string.Empty)
                    return false;

            if (this.MustHaveMiddleName)
                if (np.MiddleName == null || np.MiddleName == string.Empty)
                    return false;

            if (this.MustHaveLastName)
                if (np.LastName == null || np.LastName == string.Empty)
                    return false;
            return true;
        }

    }
    [Serializable]
    public class Options : OptionsBase
    {
        [XmlIgnore]
        public Option OptUseInitialForDuplicates = new Option("Проверять совпадение по инициалам");
        [XmlIgnore]
        public Option OptUpdateContragents = new Option("Обновлять контрагентов при импорте");

        public Options()
        {
            // Appends the two options after whatever the base constructor put in ListOptions, so
            // the base options keep their positions.
            this.ListOptions = ListOptions.Concat(new Option[2]
            {
                OptUseInitialForDuplicates,
                OptUpdateContragents 
            }).ToArray();
        }
        /// <summary>
        /// Runs the default constructor first, so the two Option instances exist before Load writes
        /// into them.
        /// </summary>
        public Options(Options o) : this() { Load(o); }

        public bool UseInitialForDuplicates { get { return OptUseInitialForDuplicates.Checked; } set { OptUseInitialForDuplicates.Checked = value; } }
        public bool UpdateContragents { get { return OptUpdateContragents.Checked; } set { OptUpdateContragents.Checked = value; } }

        /// <summary>
        /// Hides the base Load for this type. The two options take the source values into their
        /// own Option instances, so the copy does not share Option instances with the source.
        /// </summary>
        public new void Load(Options o)
        {
            base.Load(o);
            OptUseInitialForDuplicates.Checked = o.OptUseInitialForDuplicates.Checked;
            OptUpdateContragents.Checked = o.OptUpdateContragents.Checked;
        }
    }
}
