using System;
using System.Collections;

using GALRIRIX.Common;

using GALRIRIX.Economic.Import;
using GALRIRIX.BLL;
using GALRIRIX.Merger;

namespace GALRIRIX.Economic.Subjects
{
	/// <summary>
	/// SubjectsImporterResolve - 
	/// </summary>
	public class SubjectsImporterResolve : IImporterResolve 
	{
		private IHomeBase m_Home;
                public IHomeBase Home
                {
                  get { return m_Home; }
                  set { m_Home = value; }
                }

		/// <summary>
		/// Null turns off conflict collection; SafeRegisterConflict checks for this.
		/// </summary>
		public ArrayList m_Conflicts;
		
		public SubjectsImporterResolve(GALRIRIX.Economic.Import.IHomeBase home) : base()
		{
			m_Home = home;
			// default на включение сбора информации о слияниях
			m_Conflicts = new ArrayList();
		}
		/// <summary>
		/// Обработка ошибки 'Повтор' - если установлена коллекция конфликтов,
		/// записать туда новый индивидуальный конфликт
		/// </summary>
		/// <param name="de"></param>
		public void SafeRegisterConflict(DuplicatedEconomicItemException de)
		{
			if (m_Conflicts != null)
			{
				Type law_inter = typeof(ILegalPerson);
				// The condition below passes when both items are legal persons or both are not; a
				// legal person duplicated by a natural person is not recorded.
				bool p_law_new = law_inter.IsAssignableFrom(de.m_NewItem.Type); // is assignable
				bool p_law_old = law_inter.IsAssignableFrom(de.m_OldItem.Type); // is assignable
				// Если конфликтуют два юр. лица или два физлица
				if ((p_law_new && p_law_old) || (p_law_new == false && p_law_old == false))
				{
					// конфликт обозрения юр или физ лиц (по умолчанию - Конфликт)
					// Создать копию имеющихся (м.б. пустых) полей слияния
					IFieldSpecifier[] mas_fs = MergeUtil.ThisAttributeFieldSpecifiers((GALRIRIX.Economic.Subjects.ISubject)de.m_OldItem);
					// обнаружить custom типы xml-а
					ICustomFields cf = de.m_NewItem as ICustomFields;
					if (cf != null)
					{
						// Each custom field becomes an extra field specifier, so it can also be
						// merged.
						IFieldSpecifier[] mas_add = new IFieldSpecifier[cf.CustomFields.Count];
						for (int i=0; i < cf.CustomFields.Count; i ++)
							mas_add[i] = new GALRIRIX.Economic.Subjects.Merger.CustomFieldSpecifier(((ICustomField)(object)cf.CustomFields[i]).Name);
						
						// инкорпорировать добавленные поля в mas_fs
						
						int old_len = mas_fs.Length;
						// Keeps the attribute-based specifiers first and appends the custom ones
						// after them, e.g. 5 attribute and 2 custom fields give 7 entries, with
						// the custom ones at indices 5 and 6.
						Array.Resize(ref mas_fs,mas_add.Length + mas_fs.Length);

						// Копирование mas_add в mas_fs, с конца.
						int j = 0; for (int i = old_len; i < mas_fs.Length; i ++) {mas_fs[i] = mas_add[j]; j++;}
					}
					// конфликт
					GALRIRIX.Economic.Subjects.Merger.Conflict conflict = new GALRIRIX.Economic.Subjects.Merger.Conflict((GALRIRIX.Economic.Subjects.ISubject)de.m_OldItem,(GALRIRIX.Economic.Subjects.ISubject)de.m_NewItem,mas_fs);
					m_Conflicts.Add(conflict);
				}
			}
		}
		
		/// <summary>
		/// Unlike SafeRegisterConflict, this does not check m_Conflicts; it applies the same
		/// same-kind rule before merging.
		/// </summary>
		public void SafeUpdateMergeBasedOnNewConflict(GALRIRIX.BLL.ITransaction t, DuplicatedEconomicItemException de, IResolver resolver)
		{
				Type law_inter = typeof(ILegalPerson);
				bool p_law_new = law_inter.IsAssignableFrom(de.m_NewItem.Type); // is assignable
				bool p_law_old = law_inter.IsAssignableFrom(de.m_OldItem.Type); // is assignable
				// Если конфликтуют два юр. лица или два физлица
				if ((p_law_new && p_law_old) || (p_law_new == false && p_law_old == false))
				{
					resolver.ResolveMerge(t,de.m_OldItem,de.m_NewItem);
				}
		}
	} // end of class SubjectsImporterResolve
}
