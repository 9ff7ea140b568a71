/*
 * Picks one of four static specifier arrays using two tests: whether the global
 * SubjectUtil.isFullAddressed flag is set, and whether the subject's Type implements ILegalPerson.
 */
using System;
using System.Windows.Forms;
using System.Reflection;

using GALRIRIX.Merger;
using GALRIRIX.Common;

namespace GALRIRIX.Economic.Subjects.Merger
{
    internal class SpecifiersCollectionProvider
    {
        private static IFieldSpecifier[] m_LegalPersonSpecifiers;
        private static IFieldSpecifier[] m_PersonSpecifiers;
        private static IFieldSpecifier[] m_FullAddressedLegalPersonSpecifiers;
        private static IFieldSpecifier[] m_FullAddressedPersonSpecifiers;

        public static IFieldSpecifier[] GetSpecifiers ( ISubject subject )
        {
            if ( SubjectUtil.isFullAddressed )
            {
                // Any type not assignable to ILegalPerson gets the person array, and a
                // legal-person type gets the legal-person array, within the address mode that the
                // flag selects.
                if ( !typeof ( ILegalPerson ).IsAssignableFrom ( subject.Type ) )
                    return m_FullAddressedPersonSpecifiers;
                else
                    return m_FullAddressedLegalPersonSpecifiers;
            }
            else
            {
                if ( !typeof ( ILegalPerson ).IsAssignableFrom ( subject.Type ) )
                    return m_PersonSpecifiers;
                else
                    return m_LegalPersonSpecifiers;
            }
        }
    }
}
