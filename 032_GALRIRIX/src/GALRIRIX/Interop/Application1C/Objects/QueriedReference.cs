/*
 * Gives a catalog reference, known by its local name, a row selection built from a platform query
 * when a query text exists for that name, instead of the plain Select call. CreateSelect is the
 * entry point behind the SelectItems, GetItem and GetAttrib overrides in Reference80. It first
 * looks for a child named "<name>.Выборка". If there is none, it runs CreateQuery, which picks a
 * text through GetObjectQueryText, binds two enum values as parameters and returns a Query ready
 * to execute. On success the selection comes from the query result; on any exception it falls back
 * to InvokeMethod("Select"), and m_ColumnEnumerator and m_IsManualTypeReference record which path
 * ran.
 */
using System;
using System.Text;

namespace GALRIRIX.Interop.Application1C.Objects
{
	using GALRIRIX.Interop.Application1C.Interfaces;
	/// <summary>
	/// QueriedReference.
	/// </summary>
	public class QueriedReference : Reference80
	{
		#region Constructors and destructor

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="localName">Строковое имя справочника.</param>
		/// <param name="parent">Объект родитель для данного экземпляра.</param>
		public QueriedReference(string localName, object parent):base(localName, parent)
		{
		}

		#endregion
		/// <summary>
		/// These are the local names that GetObjectQueryText maps to query texts; APP1C_USERS has
		/// no case there, so a reference named "Пользователи" gets an empty text and takes the
		/// Select fallback in CreateSelect.
		/// </summary>
		public const string APP1C_CONTRACTORS = "Контрагенты";
		public const string APP1C_CONTACT_PERSONS = "КонтактныеЛица";
		public const string APP1C_NATURAL_PERSONS = "ФизическиеЛица";
		public const string APP1C_USERS = "Пользователи";
		public const string APP1C_ORGANIZATIONS = "Организации";

		#region Variables

		/// <summary>
		/// Holds the query result between Execute and Выбрать, then that result's Колонки
		/// collection after a successful query; set to null on the fallback path and left unchanged
		/// while an existing selection is reused.
		/// </summary>
		public object m_ColumnEnumerator;

		/// <summary>
		/// Starts true and becomes false only after the query path completes in CreateSelect; the
		/// fallback sets it back to true.
		/// </summary>
		public bool m_IsManualTypeReference = true;

		#endregion

		#region Helpers
		/// <summary>
		/// Создает выборку по локальному имени справочника.
		/// </summary>
		/// <returns>Выборка элементов справочника.</returns>
		public override BaseObject CreateSelect()
		{
			// For _localName "Контрагенты" the key is "Контрагенты.Выборка", the same key that
			// Reference80.CreateSelect uses.
			string selectName = String.Format("{0}.Выборка",_localName);
			BaseObject res = GetChild(selectName) as BaseObject;
			// A selection found under the key is returned without running any query, so repeated
			// GetItem and GetAttrib calls keep working on that same object.
			if (res==null)
			{
				// res gets its name and parent before either path fills it, so the fallback in the
				// catch reuses this same object.
				res = new BaseObject(selectName, this);
				try
				{
					// Any failure from here on, whether an empty query text or a platform error in
					// Выполнить or Выбрать, lands in the catch and switches to the plain Select.
					Query query = CreateQuery();
					m_ColumnEnumerator = query.Execute();
					// Выбрать on the result yields the row cursor that res wraps;
					// Reference80.GetItem later calls Next on it, and GetAttrib reads columns from
					// the current row.
					res.Update( Server1C_8.InvokeMethodForObject( m_ColumnEnumerator,"Выбрать" ) );

					// Overwritten only after Выбрать, because this variable held the result that
					// call needed; afterwards it keeps the result's Колонки collection.
					m_ColumnEnumerator = Server1C_8.GetPropertyForObject( m_ColumnEnumerator, "Колонки");

					m_IsManualTypeReference = false;
				}
				catch (Exception ex)
				{
					// The failure is logged at Info level and not rethrown, so the caller receives
					// the fallback selection instead of the exception.
					m_Log.Info(ex.Message, ex);

					m_IsManualTypeReference = true;

					m_ColumnEnumerator = null;
					// Fallback: the selection comes from the platform's Select method, as in
					// Reference80.CreateSelect; an exception thrown here is not caught and reaches
					// the caller.
					res.Update(InvokeMethod("Select"));
					return res;
				}
			}
			return res;
		}

		private Query CreateQuery()
		{
			string queryText = GetObjectQueryText();
			// Worked case: _localName "Пользователи" matches no switch case, so queryText stays
			// string.Empty and the next line throws.
			if (queryText==string.Empty)
			{
				throw new NotSupportedException(String.Format("Нет запроса для справочника \"{0}\"",_localName));
			}
			// The wrapper is parented to m_Parent and receives its platform object through Update,
			// using a new "Запрос" created on m_Parent as Server1C_8.
			Query query = new Query( m_Parent );
			query.Update( (m_Parent as Server1C_8).CreateObject("Запрос") );
			// Two enum values are read from Перечисления: ТипыКонтактнойИнформации.Адрес and
			// ЮрФизЛицо.ФизЛицо, each reached in two GetPropertyForObject steps where the second
			// replaces the first result.
			object enums = m_Parent.GetProperty( "Перечисления" );
			object contactInformationTypes = Server1C_8.GetPropertyForObject(enums, "ТипыКонтактнойИнформации");
			contactInformationTypes = Server1C_8.GetPropertyForObject(contactInformationTypes, "Адрес");
			object legalIndividual = Server1C_8.GetPropertyForObject(enums, "ЮрФизЛицо");
			legalIndividual = Server1C_8.GetPropertyForObject(legalIndividual, "ФизЛицо");
			// Both parameters are bound whichever text is chosen: every text filters addresses by
			// &АдресСсылка, while only the Контрагенты and Организации texts use &ФизЛицоСсылка in
			// their CASE.
			query.SetParameter("АдресСсылка", contactInformationTypes);
			query.SetParameter("ФизЛицоСсылка", legalIndividual);
			query.Text = queryText;
			return query;
		}

		private string GetObjectQueryText()
		{
			string result = string.Empty;
			// The string switch is an exact, case-sensitive match of _localName against the APP1C_
			// constants; any other name leaves result empty.
			switch (_localName)
			{
				case APP1C_CONTRACTORS:
					result = ContractorsQueryText();
					break;
				case APP1C_CONTACT_PERSONS:
					result = ContactPersonsQueryText();
					break;
				case APP1C_NATURAL_PERSONS:
					result = NaturalPersonsQueryText();
					break;
				case APP1C_ORGANIZATIONS:
					result = OrganizationsQueryText();
					break;
			}
			return result;
		}

		/// <summary>
		/// Every text follows one pattern: catalog columns plus Адреса.ПочтовыйАдрес from a LEFT
		/// JOIN on Ссылка. Items without a matching address still appear, with NULL in that column,
		/// and an item with several matching addresses appears once per match.
		/// </summary>
		private string ContractorsQueryText()
		{
			System.Text.StringBuilder text = new System.Text.StringBuilder();
			// Each fragment is padded with trailing spaces so joined fragments stay separated,
			// e.g. "ФизЛицоСсылка" and "THEN" never run together.
			text.Append("SELECT                                                                       ");
			text.Append("    Контрагенты.Наименование,                                                ");
			text.Append("    Адреса.ПочтовыйАдрес,                                                    ");
			text.Append("    Контрагенты.НаименованиеПолное,                                          ");
			text.Append("    Контрагенты.Комментарий,                                                 ");
			text.Append("    Контрагенты.Представление,                                               ");
			text.Append("    Контрагенты.ИНН,                                                         ");
			text.Append("    Контрагенты.КодПоОКПО,                                                   ");
			text.Append("    Контрагенты.КПП,                                                         ");
			text.Append("    Контрагенты.ОсновнойБанковскийСчет.Представление,                        ");
			text.Append("    Контрагенты.ДокументУдостоверяющийЛичность,                              ");
			// ВидКонтрагента is "ЧастноеЛицо" when ЮрФизЛицо equals the bound &ФизЛицоСсылка, and
			// "Юр. лицо" otherwise.
			text.Append("    CASE                                                                     ");
			text.Append("        WHEN Контрагенты.ЮрФизЛицо.Ссылка = &ФизЛицоСсылка                   ");
			text.Append("        THEN \"ЧастноеЛицо\"                                                 ");
			text.Append("    ELSE \"Юр. лицо\"                                                        ");
			text.Append("    END AS ВидКонтрагента                                                    ");
			text.Append("FROM                                                                         ");
			text.Append("    Справочник.Контрагенты AS Контрагенты                                    ");
			text.Append("    LEFT JOIN                                                                ");
			text.Append("        (SELECT                                                              ");
			text.Append("             Контакты.Представление AS ПочтовыйАдрес,                        ");
			text.Append("             Контакты.Объект.Ссылка AS Ссылка                                ");
			text.Append("         FROM                                                                ");
			text.Append("             РегистрСведений.КонтактнаяИнформация AS Контакты                ");
			// Only contact rows of the type bound to &АдресСсылка whose kind name or string form
			// contains "почт" are joined.
			text.Append("         WHERE                                                               ");
			text.Append("             Контакты.Тип.Ссылка = &АдресСсылка                              ");
			text.Append("             AND (Контакты.Вид.Наименование LIKE \"%почт%\"                  ");
			text.Append("                  OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")       ");
			text.Append("        ) AS Адреса                                                          ");
			text.Append("    ON Контрагенты.Ссылка = Адреса.Ссылка                                    ");
			return text.ToString();
		}

		/// <summary>
		/// Uses the same address join as the other texts, without the ВидКонтрагента CASE.
		/// </summary>
		private string NaturalPersonsQueryText()
		{
			System.Text.StringBuilder text = new System.Text.StringBuilder();
			text.Append("SELECT                                                                  ");
			text.Append("   ФизическиеЛица.Наименование,                                         ");
			text.Append("   Адреса.ПочтовыйАдрес,                                                ");
			text.Append("   ФизическиеЛица.ИНН,                                                  ");
			text.Append("   ФизическиеЛица.Комментарий,                                          ");
			text.Append("   ФизическиеЛица.МестоРождения,                                        ");
			text.Append("   ФизическиеЛица.ДатаРождения                                          ");
			text.Append("FROM                                                                    ");
			text.Append("   Справочник.ФизическиеЛица AS ФизическиеЛица                          ");
			text.Append("   LEFT JOIN                                                            ");
			text.Append("       (SELECT                                                          ");
			text.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			text.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			text.Append("        FROM                                                            ");
			text.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			text.Append("        WHERE                                                           ");
			text.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			text.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			text.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			text.Append("       ) AS Адреса                                                      ");
			text.Append("      ON ФизическиеЛица.Ссылка = Адреса.Ссылка                          ");
			return text.ToString();
		}

		/// <summary>
		/// Same shape as ContractorsQueryText, with Организации columns and the same ВидКонтрагента
		/// CASE.
		/// </summary>
		private string OrganizationsQueryText()
		{
			System.Text.StringBuilder text = new System.Text.StringBuilder();
			text.Append("SELECT                                                                  ");
			text.Append("   Организации.Наименование,                                            ");
			text.Append("   Адреса.ПочтовыйАдрес,                                                ");
			text.Append("   Организации.Префикс,                                                 ");
			text.Append("   Организации.НаименованиеПолное,                                      ");
			text.Append("   Организации.ИНН,                                                     ");
			text.Append("   Организации.НаименованиеОКОПФ,                                       ");
			text.Append("   Организации.НаименованиеОКФС,                                        ");
			text.Append("   Организации.НаименованиеИМНС,                                        ");
			text.Append("   Организации.НаименованиеОКВЭД,                                       ");
			text.Append("   CASE                                                                 ");
			text.Append("       WHEN Организации.ЮрФизЛицо.Ссылка = &ФизЛицоСсылка               ");
			text.Append("       THEN \"ЧастноеЛицо\"                                             ");
			text.Append("   ELSE \"Юр. лицо\"                                                    ");
			text.Append("   END AS ВидКонтрагента                                                ");
			text.Append("FROM                                                                    ");
			text.Append("   Справочник.Организации AS Организации                                ");
			text.Append("   LEFT JOIN                                                            ");
			text.Append("       (SELECT                                                          ");
			text.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			text.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			text.Append("        FROM                                                            ");
			text.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			text.Append("        WHERE                                                           ");
			text.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			text.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			text.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			text.Append("       ) AS Адреса                                                      ");
			text.Append("   ON Организации.Ссылка = Адреса.Ссылка                                ");
			return text.ToString();
		}

		/// <summary>
		/// Selects the name parts, position and description fields of КонтактныеЛица with the
		/// shared address join and no CASE column.
		/// </summary>
		private string ContactPersonsQueryText()
		{
			System.Text.StringBuilder text = new System.Text.StringBuilder();
			text.Append("SELECT                                                                  ");
			text.Append("   КонтактныеЛица.Наименование,                                         ");
			text.Append("   КонтактныеЛица.Фамилия,                                              ");
			text.Append("   КонтактныеЛица.Имя,                                                  ");
			text.Append("   КонтактныеЛица.Отчество,                                             ");
			text.Append("   Адреса.ПочтовыйАдрес,                                                ");
			text.Append("   КонтактныеЛица.Должность,                                            ");
			text.Append("   КонтактныеЛица.Описание,                                             ");
			text.Append("   КонтактныеЛица.ДатаРождения                                          ");
			text.Append("FROM                                                                    ");
			text.Append("   Справочник.КонтактныеЛица AS КонтактныеЛица                          ");
			text.Append("   LEFT JOIN                                                            ");
			text.Append("       (SELECT                                                          ");
			text.Append("            Контакты.Представление AS ПочтовыйАдрес,                    ");
			text.Append("            Контакты.Объект.Ссылка AS Ссылка                            ");
			text.Append("        FROM                                                            ");
			text.Append("            РегистрСведений.КонтактнаяИнформация AS Контакты            ");
			text.Append("        WHERE                                                           ");
			text.Append("            Контакты.Тип.Ссылка = &АдресСсылка                          ");
			text.Append("            AND (Контакты.Вид.Наименование LIKE \"%почт%\"              ");
			text.Append("                 OR ВЫРАЗИТЬ(Контакты.Вид AS STRING) LIKE \"%почт%\")   ");
			text.Append("       ) AS Адреса                                                      ");
			text.Append("   ON КонтактныеЛица.Ссылка = Адреса.Ссылка                             ");
			return text.ToString();
		}
		#endregion
	}
}
