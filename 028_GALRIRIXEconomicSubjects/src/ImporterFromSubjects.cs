/*
 * Copies legal and natural persons from a list or from another home into a target home. All
 * constructors lead to one that passes a SubjectsImporterResolve for the target, the source items
 * and their count to ImporterFromEconomicItem. For each item, AddedItem creates a new subject of
 * the same kind in a new transaction, copies its fields and returns it with the transaction and a
 * display name.
 */
using System;
using System.Collections;

using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// Summary description for ImporterFromSubjects.
	/// </summary>
	public class ImporterFromSubjects : ImporterFromEconomicItem
	{
		// Конструкторы
		public ImporterFromSubjects(IHome home, IList list) : this(home, list, list.Count)
		{}

		/// <summary>
		/// Reads the source home's EconomicItems twice: once as the source and once for the count.
		/// </summary>
		public ImporterFromSubjects(IHome home, IHome home_src) : this(home, home_src.EconomicItems, home_src.EconomicItems.Count)
		{}
		
		public ImporterFromSubjects(IHome home, IEnumerable source, int count) : base(new SubjectsImporterResolve(home), source, count)
		{}

		protected override
		IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
		{
			IEconomicItem r_value;
			// Items whose Type is assignable to ILegalPerson are copied as legal persons. Every
			// other item is cast to INaturalPerson, which throws if it is neither.
			if (typeof(ILegalPerson).IsAssignableFrom(item.Type))
                        {
				ILegalPerson lp_src = (ILegalPerson)item;
				transaction = this.ImporterResolve.Home.StartTransaction();
				ILegalPerson r_value_t = ((IHome)this.ImporterResolve.Home).AddLegalPerson(transaction);
				
				LegalPersonUtil.CopyFromTo(lp_src,r_value_t);
				
				this.ImporterResolve.Home.ChangeFields(lp_src);

				r_value = r_value_t;
			}
			else
			{
				INaturalPerson nat_src = (INaturalPerson)item;
				transaction = this.ImporterResolve.Home.StartTransaction();
				INaturalPerson r_value_t = ((IHome)this.ImporterResolve.Home).AddNaturalPerson(transaction);
				
				NaturalPersonUtil.CopyFromTo(nat_src,r_value_t);
				
				this.ImporterResolve.Home.ChangeFields(nat_src);

				r_value = r_value_t;
			}
			// The display name comes from the new copy, not from the source item.
			name = SubjectUtil.NameForList((ISubject)r_value);
			return r_value;
		}
	}
}
