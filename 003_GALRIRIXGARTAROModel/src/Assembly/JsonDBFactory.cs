/*
 * Reads bankruptcy procedure data through the business-object classes (meetings, contacts,
 * creditor registry, workers, managers, debtors, representatives, document templates) and turns it
 * into JSON strings for the meeting pages, with a few small writes back: the Rosreestr office, the
 * reception hours and a created SRO contact. Most methods follow one path: load rows, shape each
 * into an anonymous view with an AddressModel whose full text comes from CreateAddressString, and
 * serialize with a fresh JavaScriptSerializer. The creditor lists first fill one
 * CreditorRegistryDS with registry rows, then included claims, and in some methods claim history,
 * before GetCreditorClaimFourthStage reads sums from it. Duplicates are kept out by a list of
 * contact ids that grows in step with the list of views, index for index, which the merge through
 * JoinCreditors relies on.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using GALRIRIX.Common.DataMap;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Base;
using System.Text;
using GALRIRIX.GARTARO.Common;
using System.Web.Script.Serialization;
using System.Text.RegularExpressions;
using log4net;
using CaseForms;

namespace GALRIRIX.GARTARO.Model.Assembly
{
	/// <summary>
	/// Public methods mostly return finished JSON strings. LastAssemblyAddress instead returns the
	/// parsed address dictionary, so that other methods here can embed it. No state is kept between
	/// calls apart from the logger and JsonDateSettings.
	/// </summary>
	public static class JsonDBFactory
	{
	    /// <summary>
	    /// Used only by GetProcedureAgendaFull, to log each meeting JSON's length against the
	    /// growing serializer limit.
	    /// </summary>
	    private static ILog log = LogManager.GetLogger(typeof (JsonDBFactory));
        /// <summary>
        /// How a meeting's JSON is written back (Newtonsoft): dates as ISO 8601 text in their own kind,
        /// which the Json setter of AssemblyAdapter parses again; a field the page did not send stays out.
        /// </summary>
        public static readonly Newtonsoft.Json.JsonSerializerSettings JsonDateSettings = new Newtonsoft.Json.JsonSerializerSettings
        {
            NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore,
            DateFormatHandling = Newtonsoft.Json.DateFormatHandling.IsoDateFormat,
            DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.RoundtripKind
        };
        /// <summary>
        /// Lists the procedure's meetings as id plus date text, in the order AssemblyBO returns
        /// them. The date uses the "f" pattern (full date, short time) under the invariant culture,
        /// so the text does not change with the server's culture settings.
        /// </summary>
        public static string AssembliesJson(Guid manProcId)
		{
            var assemblies = new List<object>();
            foreach (DataRow row in AssemblyBO.GetAssembliesForManProcId(manProcId).Rows)
            {
                // The date is read as nullable and then its Value is taken, so each row is
                // expected to carry a date. GetAssemblyListByManProcByType filters out dateless
                // rows instead.
                string assemblyDate = row.Field<DateTime?>("assembly_date").Value.ToString("f", CultureInfo.InvariantCulture);
                assemblies.Add(new{assemblyid= row["assembly_id"],assemblydate=assemblyDate});
            }
		    return new JavaScriptSerializer().Serialize(assemblies);
		}
        /// <summary>
        /// Gives the date and main issues of earlier meetings relative to the current one, so the
        /// page can reuse them. The meeting kind is read from the procedure, and rows without
        /// stored JSON are skipped.
        /// </summary>
        public static string LastAssembliesJson(string dateCurrentAssebly, Guid manProcId)
        {
            var assembliesList = new List<object>();
            AssemblyType assemblyType = AssemblyBO.GetAssemblyType(manProcId);
            // DateTime.Parse uses the server's current culture, so the page must send the date in
            // that culture's format. Text it cannot read throws FormatException.
            DateTime date = DateTime.Parse(dateCurrentAssebly);
            foreach (DataRow assembly in AssemblyBO.GetLastAssembliesByCurrentDate(date, manProcId, assemblyType).Rows)
            {
                if (assembly["json"] != DBNull.Value)
                {
                    // The stored meeting JSON is read loosely: objects come back as
                    // Dictionary<string, object>. The date and the "основныеВопросы" list are
                    // taken by key and passed through unchanged.
                    var assemblyData = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(assembly["json"].ToString());
                    assembliesList.Add(new { datetime = assemblyData["датаСобрания"], issue = ((Dictionary<string, object>)assemblyData["вопросы"])["основныеВопросы"] });
                }
            }
                
            return new JavaScriptSerializer().Serialize(assembliesList);
        }
        /// <summary>
        /// Looks only at the first meeting in the order GetByManProcIDByOrder gives and returns its
        /// "адресСобрания" object. It returns null when there is no meeting or that first meeting
        /// has no JSON; a later meeting is not tried in that case.
        /// </summary>
        public static Dictionary<string,object> LastAssemblyAddress(Guid manProcId)
        {
            AssemblyDS assemblies = AssemblyBO.GetByManProcIDByOrder(manProcId);
            AssemblyDS.AssemblyTable table = assemblies.Assembly;
            if (table.Count > 0)
            {
                object json = table[0]["json"];
                if (json != DBNull.Value)
                {
                    var assemblyData = (Dictionary<string,object>)new JavaScriptSerializer().DeserializeObject(json.ToString());
                    return (Dictionary<string, object>)assemblyData["адресСобрания"];
                }
            }
            return null;

        }
		/// <summary>
		/// Builds the view of a contact picked in a lookup, marked selected and not registered.
		/// Only the first view is serialized, so at least one contact is needed; indexing an empty
		/// list throws ArgumentOutOfRangeException.
		/// </summary>
		public static string NotificationContactSelectedInLookup(IEnumerable<ContactDS.ContactRow> contacts)
		{
		    object contact = CreateContactViewList(contacts, true, false)[0];
		    return new JavaScriptSerializer().Serialize(contact);
		}

		/// <summary>
		/// Gives the same views for all picked contacts, as one JSON array in input order.
		/// </summary>
		public static string NotificationContactsSelectedInLookup(IEnumerable<ContactDS.ContactRow> contacts)
		{
		    return new JavaScriptSerializer().Serialize(CreateContactViewList(contacts, true, false));
		}

		/// <summary>
		/// Loads one contact by id and serializes its contact view with the page's flags. The first
		/// row is taken directly, so the id must exist.
		/// </summary>
		public static string ContactByID(Guid contactId, bool selected,bool registered)
        {
            var table = ContactBO.GetById(contactId, null);
            ContactDS.ContactRow contact = table.Contact[0];
		    return new JavaScriptSerializer().Serialize(CreateContactView(contact, selected, registered));
		}

        /// <summary>
        /// Returns the manager's SRO as a notification view with status "СРО", no vote and an empty
        /// AmountHolder. If no SRO contact is found, one is created first.
        /// </summary>
        public static string GetSRO(Guid managerID)
        {
            var managerTable = ManagerBO.GetById(managerID, null);
            var manager = managerTable.Manager[0];
            var sroTable = ContactBO.GetManagerSROByINN(manager.sro_inn);

            // The lookup falls back in steps: by sro_inn, then by memberof, then by shortsro. The
            // first non-empty result is used, so a match by INN skips both name lookups.
            if (sroTable.Count == 0)
            {
                // получаем СРО по наименованию
                sroTable = ContactBO.GetSROByName(manager.memberof);
                if (sroTable.Count == 0)
                {
                    // получаем СРО по аббревиатуре
                    sroTable = ContactBO.GetSROByName(manager.shortsro);
                    if (sroTable.Count == 0)
                    {
                        //СРО не найдено - создаем из данных 
                        ContactDS sroDs = new ContactDS();
                        ContactDS.ContactRow row = ContactBO.NewContactRow(sroDs);
						row.type_id = DBCommon.GetGuid(DBCommon.ContactType.SRO);
                        row.lastname = manager.memberof;
                        row.inn = manager.sro_inn;
                        row.ogrn = manager.sro_ogrn;
                        row.a_address = manager.sro_address;
                        sroDs.Contact.AddContactRow(row);
                        ContactBO.Create(sroDs, null);
                        sroTable = ContactBO.GetSROByName(manager.memberof);
                    }
                }
            }
            var result = CreateCreditorViewNotification(sroTable[0], "СРО", false, new AmountHolder());

            return new JavaScriptSerializer().Serialize(result);
        }

        /// <summary>
        /// Returns the contact tied to the procedure by contact_id as a notification view with
        /// status "иной". It returns an empty string, not JSON, when the procedure has no contact,
        /// so callers must handle both outcomes.
        /// </summary>
        public static string GetJudgeInfo(Guid manProcID)
        {
            ManagerProcedureDS.ManagerProcedureRow manProcedureRow = ManagerProcedureBO.GetByManProcId(manProcID, null).ManagerProcedure[0];
            if (manProcedureRow.Iscontact_idNull()) return String.Empty;
            ContactDS.ContactRow row = ContactBO.GetById(manProcedureRow.contact_id, null).Contact[0];

            var result = CreateCreditorViewNotification(row, "иной", false, new AmountHolder());
            return new JavaScriptSerializer().Serialize(result);
        }
        /// <summary>
        /// Lists third-queue creditors as voting members on the meeting date. Unsecured creditors
        /// are built before secured ones. A creditor found in both tables is added once, from the
        /// unsecured pass, and its view still carries both sums, because
        /// GetCreditorClaimFourthStage computes them together.
        /// </summary>
        public static string GetCreditorsThirdStageForMembers(Guid manProcId, DateTime assemblyDate)
        {
            // These are the part codes passed to GetIncludedByQueuePartAndDate together with queue
            // 3.
            const byte НеЗалоговая = 2;
            const byte Залоговая = 1;
            const byte Третья = 3;
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.Member);
            List<object> creditorsThird = new List<object>();
            List<Guid> creditorsThirdId = new List<Guid>();
            // Both tables are read for the meeting date. The secured one is fetched first but
            // built second.
            ContactDS.ContactDataTable залоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, Третья);
            ContactDS.ContactDataTable неЗалоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, Третья);
            CreditorRegistryDS creditorsDs = new CreditorRegistryDS();
            // Queue-3 registry rows go into creditorsDs, where GetCreditorClaimFourthStage looks
            // them up by contact_id, queue and part. The included claims are loaded next, before
            // any view is built.
            CreditorRegistryBO.GetAllFirstSecondParts(manProcId, Третья, creditorsDs, true, null);
            CreditorClaimBO.GetListIncludedByManProcId(creditorsDs, assemblyDate, manProcId);
            CreateCreditorViewByStatusForBuilders(неЗалоговаяТаблица, creditorsThirdId, creditorsThird, status, manProcId, assemblyDate, Третья, creditorsDs);
            CreateCreditorViewByStatusForBuilders(залоговаяТаблица, creditorsThirdId, creditorsThird, status, manProcId, assemblyDate, Третья, creditorsDs);

            return new JavaScriptSerializer().Serialize(creditorsThird.ToArray());
        }
        /// <summary>
        /// Builds voting members for a builder from three lists, then merges them: builders' queue
        /// (10) creditors come first, then queue-3 creditors, both with the Member status, then
        /// queue-100 creditors with the FinancialOrganization status. A creditor already in the
        /// merged list is not repeated; JoinCreditors adds its secured and unsecured sums to the
        /// existing entry.
        /// </summary>
        public static string GetCreditorsBuildersForMembers(Guid manProcId, DateTime assemblyDate)
        {
            string statusГрупповой = CodeAndDescriptionAttribute.GetDescription(StatusRepr.Member);
            string statusПравоГолоса = CodeAndDescriptionAttribute.GetDescription(StatusRepr.FinancialOrganization);
            const byte НеЗалоговая = 2;
            const byte Залоговая = 1;
            const byte ДляЗастройщиков = 10;

            const byte Третья = 3;
            //Получаем залоговые и не залоговые для застройщиков
            ContactDS.ContactDataTable залоговаяДляЗастройщиковТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, ДляЗастройщиков);
            ContactDS.ContactDataTable неЗалоговаяДляЗастройщиковТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, ДляЗастройщиков);
            //строим для застройщиков
            CreditorRegistryDS creditorsDs = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorsDs, true, null);
            CreditorClaimBO.GetListIncludedByManProcId(creditorsDs, assemblyDate, manProcId);
            List<object> creditorsForBuilders = new List<object>();
            List<Guid> creditorIdListFromBuilders = new List<Guid>();
            CreateCreditorViewByStatusForBuilders(неЗалоговаяДляЗастройщиковТаблица, creditorIdListFromBuilders, creditorsForBuilders, statusГрупповой, manProcId, assemblyDate, ДляЗастройщиков, creditorsDs);
            CreateCreditorViewByStatusForBuilders(залоговаяДляЗастройщиковТаблица, creditorIdListFromBuilders, creditorsForBuilders, statusГрупповой, manProcId, assemblyDate, ДляЗастройщиков, creditorsDs);

            //Получаем 3 залоговые не залоговые для группового имени
            ContactDS.ContactDataTable залоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, Третья);
            ContactDS.ContactDataTable неЗалоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, Третья);
            //строим "групповые" из 3 очереди залоговые и не залоговые
            var creditorsIds = new List<Guid>();
            List<object> creditorsThird = new List<object>();
            CreateCreditorViewByStatusForBuilders(неЗалоговаяТаблица, creditorsIds, creditorsThird, statusГрупповой, manProcId, assemblyDate, Третья, creditorsDs);
            CreateCreditorViewByStatusForBuilders(залоговаяТаблица, creditorsIds, creditorsThird, statusГрупповой, manProcId, assemblyDate, Третья, creditorsDs);

            //смещаем
            const int УдалятьМеньше = 100;
		    ContactDS.ContactDataTable creditorsRemove = CreditorRegistryBO.GetIncludedBuildingByDate(manProcId, assemblyDate);
		    // In this method claim history is added to the shared set only here, after the
		    // queue-10 and queue-3 views are built. The queue-100 pass uses it through
		    // CalculateIsHistoryForBuilding.
		    CreditorClaimHistoryBO.GetListByManprocId(creditorsDs, manProcId);
            List<object> creditorsRemove1 = new List<object>();
            List<Guid> creditorIdList1 = new List<Guid>();
            CreateCreditorViewByStatusForBuilders(creditorsRemove, creditorIdList1, creditorsRemove1, statusПравоГолоса, manProcId, assemblyDate, УдалятьМеньше, creditorsDs);

            // The merge starts from the builders' list and its ids. They are kept index-aligned in
            // creditors and creditorIds, so creditorIds.IndexOf gives the position of a creditor's
            // view in creditors.
            var creditors = new List<object>();
            var creditorIds = new List<Guid>();
            creditors.AddRange(creditorsForBuilders);
            creditorIds.AddRange(creditorIdListFromBuilders);
            var serializer = new JavaScriptSerializer();
            // creditorsThird[i] and creditorsIds[i] belong to the same creditor, because
            // CreateCreditorViewByStatusForBuilders appends to both lists together. Example: a
            // creditor with 100 secured in the builders' list and 50 secured, 20 unsecured in
            // queue 3 ends as one entry with 150 and 20.
            for(int i=0;i<creditorsIds.Count;i++)
                if (!creditorIds.Contains(creditorsIds[i]))
                {
                    creditors.Add(creditorsThird[i]);
                    creditorIds.Add(creditorsIds[i]);
                }
                else
                {
                    // JoinCreditors replaces creditors with a re-deserialized copy, so after the
                    // first join its items are dictionaries rather than anonymous objects. Both
                    // kinds serialize to the same keys.
                    JoinCreditors(serializer, creditorsThird, creditorsIds, i, creditorIds, ref creditors);
                }
            // Queue-100 creditors are merged the same way, after queue 3. A creditor present in
            // all three lists has all three sets of sums added.
            for(int i=0;i<creditorIdList1.Count;i++)
                if (!creditorIds.Contains(creditorIdList1[i]))
                {
                    creditors.Add(creditorsRemove1[i]);
                    creditorIds.Add(creditorIdList1[i]);
                }
                else
                {
                    JoinCreditors(serializer, creditorsRemove1, creditorIdList1, i, creditorIds, ref creditors);
                }

            return new JavaScriptSerializer().Serialize(creditors.ToArray());
        }

        /// <summary>
        /// Lists third-queue creditors to notify. The selection and order are the same as
        /// GetCreditorsThirdStageForMembers, with claim history also loaded into the data set. Each
        /// creditor still needs a non-zero sum to be listed, but becomes a short view through the
        /// two-argument CreateCreditorViewNotification, with no vote flag or sums.
        /// </summary>
        public static string GetCreditorsThirdStageForNotification(Guid manProcId, DateTime assemblyDate)
        {
            const byte НеЗалоговая = 2;
            const byte Залоговая = 1;
            const byte Третья = 3;
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.Member);
            List<object> creditorsThird = new List<object>();
            List<Guid> creditorsThirdId = new List<Guid>();
            ContactDS.ContactDataTable залоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, Третья);
            ContactDS.ContactDataTable неЗалоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, Третья);
            //Исчерпывающий список Кредиторов 3 очереди
            CreditorRegistryDS creditorsDs = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllFirstSecondParts(manProcId, Третья, creditorsDs, true, null);
            CreditorClaimBO.GetListIncludedByManProcId(creditorsDs, assemblyDate, manProcId);
            CreditorClaimHistoryBO.GetListByManprocId(creditorsDs, manProcId);
		    CreateCreditorViewByStatusForNotification(неЗалоговаяТаблица, creditorsThirdId, creditorsThird, status, manProcId, assemblyDate, Третья, creditorsDs);
		    CreateCreditorViewByStatusForNotification(залоговаяТаблица, creditorsThirdId, creditorsThird, status, manProcId, assemblyDate, Третья, creditorsDs);

            return new JavaScriptSerializer().Serialize(creditorsThird.ToArray());
        }
        /// <summary>
        /// Notification form of GetCreditorsBuildersForMembers. One id list is shared by all three
        /// passes, so a creditor appears only once, in the first group where it qualifies
        /// (builders' queue, then queue 3, then queue 100). Nothing is summed; the three groups are
        /// simply concatenated in that order.
        /// </summary>
        public static string GetCreditorsBuildersForNotification(Guid manProcId, DateTime assemblyDate)
        {
            string statusГрупповой = CodeAndDescriptionAttribute.GetDescription(StatusRepr.Member);
            string statusПравоГолоса = CodeAndDescriptionAttribute.GetDescription(StatusRepr.FinancialOrganization);
            const byte НеЗалоговая = 2;
            const byte Залоговая = 1;
            const byte ДляЗастройщиков = 10;
            const byte Третья = 3;
            //Получаем залоговые и не залоговые для застройщиков
            ContactDS.ContactDataTable залоговаяДляЗастройщиковТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, ДляЗастройщиков);
            ContactDS.ContactDataTable неЗалоговаяДляЗастройщиковТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, ДляЗастройщиков);
            //строим для застройщиков
            CreditorRegistryDS creditorsDs = new CreditorRegistryDS();
            CreditorRegistryBO.GetAllForBuildingAssembly(manProcId, creditorsDs, true, null);
            CreditorClaimBO.GetListIncludedByManProcId(creditorsDs, assemblyDate, manProcId);
            // Unlike the members form, history is loaded before the builders' pass, so every pass
            // here runs with it in the data set.
            CreditorClaimHistoryBO.GetListByManprocId(creditorsDs, manProcId);
            List<object> creditorsForBuilders = new List<object>();
		    List<Guid> creditorIdListFromBuilders = new List<Guid>();
            CreateCreditorViewByStatusForNotification(неЗалоговаяДляЗастройщиковТаблица, creditorIdListFromBuilders, creditorsForBuilders, statusГрупповой, manProcId, assemblyDate, ДляЗастройщиков, creditorsDs);
            CreateCreditorViewByStatusForNotification(залоговаяДляЗастройщиковТаблица, creditorIdListFromBuilders, creditorsForBuilders, statusГрупповой, manProcId, assemblyDate, ДляЗастройщиков, creditorsDs);

            //Получаем 3 залоговые не залоговые для группового имени
            ContactDS.ContactDataTable залоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, Залоговая, Третья);
            ContactDS.ContactDataTable неЗалоговаяТаблица = CreditorRegistryBO.GetIncludedByQueuePartAndDate(manProcId, assemblyDate, НеЗалоговая, Третья);
            //строим "групповые" из 3 очереди залоговые и не залоговые
		    List<object> creditorsThird = new List<object>();
		    CreateCreditorViewByStatusForNotification(неЗалоговаяТаблица, creditorIdListFromBuilders, creditorsThird, statusГрупповой, manProcId, assemblyDate, Третья, creditorsDs);
            CreateCreditorViewByStatusForNotification(залоговаяТаблица, creditorIdListFromBuilders, creditorsThird, statusГрупповой, manProcId, assemblyDate, Третья, creditorsDs);

            //смещаем
		    ContactDS.ContactDataTable creditorsRemove = CreditorRegistryBO.GetIncludedBuildingByDate(manProcId, assemblyDate);
		    List<object> creditorsRemove1 = new List<object>();
            // (byte)100 is the same queue value as УдалятьМеньше in the members form: it selects
            // part-0 registry rows and building_sum.
            CreateCreditorViewByStatusForNotification(creditorsRemove, creditorIdListFromBuilders, creditorsRemove1, statusПравоГолоса, manProcId, assemblyDate, (byte)100, creditorsDs);
            List<object> creditors = new List<object>();
            creditors.AddRange(creditorsForBuilders);
            creditors.AddRange(creditorsThird);
            creditors.AddRange(creditorsRemove1);
            return new JavaScriptSerializer().Serialize(creditors.ToArray());
        }
        /// <summary>
        /// Adds the sums of the creditor at position i of the incoming lists to the entry for the
        /// same contact already in creditorList. The incoming view and the whole merged list both
        /// go through a serialize/deserialize round trip, so their "требованияСумма" fields can be
        /// read by key. A null sum counts as 0 through the "0" text. Example: existing 100 secured,
        /// null unsecured plus incoming null secured, 20 unsecured gives 100 and 20.
        /// </summary>
        private static void JoinCreditors(JavaScriptSerializer jsSerializer, List<object> creditorListFourthStage, List<Guid> creditorIdListFourthStage, int i, List<Guid> creditorListID, ref List<object> creditorList)
        {
            var serCreditor = jsSerializer.Serialize(creditorListFourthStage[i]);
            var creditor = (Dictionary<string, object>)jsSerializer.DeserializeObject(serCreditor);
            var залоговаяСумма = ((Dictionary<string, object>)creditor["требованияСумма"])["залоговаяСумма"];
            var неЗалоговаяСумма = ((Dictionary<string, object>)creditor["требованияСумма"])["неЗалоговаяСумма"];
            // This is the creditor's position in the merged list. It is valid because the caller
            // calls this only when creditorListID holds the id, and keeps creditorListID aligned
            // with creditorList.
            var index = creditorListID.IndexOf(creditorIdListFourthStage[i]);

            var serCreditList = jsSerializer.Serialize(creditorList);
            var creditorsList = (object[])jsSerializer.DeserializeObject(serCreditList);
            var оlреЗалоговаяСуммаList= ((Dictionary<string, object>)((Dictionary<string, object>)creditorsList[index])["требованияСумма"])["залоговаяСумма"];
            var неЗалоговаяСуммаList= ((Dictionary<string, object>)((Dictionary<string, object>)creditorsList[index])["требованияСумма"])["неЗалоговаяСумма"];
            var требованияСумма = new AmountHolder
                                                         {
                                                             FirstAmount =
                                                                 decimal.Parse(залоговаяСумма == null ? "0" : залоговаяСумма.ToString()) + 
                                                                 decimal.Parse(оlреЗалоговаяСуммаList == null ? "0" : оlреЗалоговаяСуммаList.ToString()),
                                                             SecondAmount =
                                                                 decimal.Parse(неЗалоговаяСумма == null ? "0" : неЗалоговаяСумма.ToString()) + 
                                                                 decimal.Parse(неЗалоговаяСуммаList == null ? "0" : неЗалоговаяСуммаList.ToString()),
                                                         };
            ((Dictionary<string, object>)creditorsList[index])["требованияСумма"] = new { залоговаяСумма = требованияСумма.FirstAmount, неЗалоговаяСумма = требованияСумма.SecondAmount };
            // The ref list is swapped for the deserialized copy that holds the updated entry.
            // Order and count are unchanged, so the caller's later Contains and IndexOf checks
            // still line up.
            creditorList = creditorsList.ToList();
        }
        /// <summary>The procedure's meetings of one kind that have a date, latest first, as AssembliesJson lists them.</summary>
        public static string GetAssemblyListByManProcByType(Guid manProcId, AssemblyType assemblyType)
        {
            var assemblies = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, assemblyType).Rows.Cast<DataRow>()
                .Where(row => row["assembly_date"] != DBNull.Value)
                .Select(row => new { assemblyid = row["assembly_id"], assemblydate = ((DateTime)row["assembly_date"]).ToString("f", CultureInfo.InvariantCulture) });
            return new JavaScriptSerializer().Serialize(assemblies.ToArray());
        }

        /// <summary>
        /// Status text given to every worker view, for members and for notification alike.
        /// </summary>
        private const string WorkerStatus = "Работник должника";

        /// <summary>The contacts of the debtor's workers employed at the date.</summary>
        private static IEnumerable<ContactDS.ContactRow> GetWorkerContacts(Guid debtorId, DateTime date)
        {
            // Workers without a contact_id are skipped, and so are ids with no contact row. One
            // contact query runs per worker, lazily, each time the sequence is enumerated.
            return WorkerBO.GetWorkerByDateDeptorId(debtorId, date).Worker.Where(worker => !worker.Iscontact_idNull())
                .Select(worker => ContactBO.GetById(worker.contact_id, null).Contact).Where(table => table.Count > 0).Select(table => table[0]);
        }

        /// <summary>The debtor's workers employed at the meeting's date, as participants with a vote.</summary>
        public static string GetWorkersForMembers(Guid debtorId, DateTime assemblyDate)
        {
            // Workers get the member form of the view, with a vote and a fresh AmountHolder, so
            // their sum fields carry whatever an empty AmountHolder holds.
            return new JavaScriptSerializer().Serialize(GetWorkerContacts(debtorId, assemblyDate).Select(contact => CreateCreditorViewNotification(contact, WorkerStatus, true, new AmountHolder())).ToArray());
        }

        /// <summary>The debtor's workers employed at the meeting's date, as persons to notify.</summary>
        public static string GetWorkersForNotification(Guid debtorId, DateTime assemblyDate)
        {
            // The two-argument view is used, so a worker with a second address is shown at it,
            // with no vote or sums.
            return new JavaScriptSerializer().Serialize(GetWorkerContacts(debtorId, assemblyDate).Select(contact => CreateCreditorViewNotification(contact, WorkerStatus)).ToArray());
        }

        /// <summary>How many of the debtor's workers are not dismissed.</summary>
        public static string GetCountWorker(Guid debtorId, Guid manProcId)
        {
            // A worker counts when fired is null or false, so a worker with no fired value counts
            // as employed. The number is serialized bare; four such workers give the text 4.
            return new JavaScriptSerializer().Serialize(WorkerBO.GetByDeptorId(debtorId).Worker.Count(worker => worker.IsfiredNull() || !worker.fired));
        }

        /// <summary>A citizen debtor's name parts and address.</summary>
        public static string GetPhysicFIOAndAddress(Guid debtorId)
        {
            DeptorDS.DeptorRow debtor = DeptorBO.GetById(debtorId, null).Deptor[0];
            // The name columns are read through the row indexer with "as string", so a DBNull part
            // becomes null and is written as JSON null.
            return new JavaScriptSerializer().Serialize(new { lastname = debtor["last_name"] as string, firstname = debtor["first_name"] as string, middlename = debtor["middle_name"] as string, address = GetDebtorAddressModel(debtorId) });
        }

        /// <summary>The name parts of a company debtor's head and the debtor's address.</summary>
        public static string GetFIODirectorAndAddress(Guid debtorId)
        {
            DeptorDS.DeptorRow debtor = DeptorBO.GetById(debtorId, null).Deptor[0];
            // Uses the same shape as GetPhysicFIOAndAddress, so the page reads both alike. Here
            // the name parts come from the manager_* columns of the debtor row.
            return new JavaScriptSerializer().Serialize(new { lastname = debtor["manager_lastname"] as string, firstname = debtor["manager_firstname"] as string, middlename = debtor["manager_middlename"] as string, address = GetDebtorAddressModel(debtorId) });
        }

        /// <summary>The procedure's Rosreestr office as a person to notify; empty when the procedure names none.</summary>
        public static string GetRosreestr(Guid debtorId, Guid manProcId)
        {
            ManagerProcedureDS.ManagerProcedureRow procedure = ManagerProcedureBO.GetByManProcId(manProcId, null).ManagerProcedure[0];
            if (procedure.Isrosreestr_idNull()) return String.Empty;
            ContactDS.ContactDataTable contacts = ContactBO.GetById(procedure.rosreestr_id, null).Contact;
            return contacts.Count == 0 ? String.Empty : new JavaScriptSerializer().Serialize(CreateCreditorViewNotification(contacts[0], "иной"));
        }

        /// <summary>Stores the contact chosen as the procedure's Rosreestr office (its id as text).</summary>
        public static void SaveRosreestr(Guid manProcId, string rosreestrId)
        {
            // The parameters are positional: @p0 takes the parsed contact id and @p1 the procedure
            // id. new Guid throws FormatException when rosreestrId is not Guid text, before any
            // update runs.
            DataAccess.Execute("UPDATE ManagerProcedure SET rosreestr_id = @p0 WHERE manproc_id = @p1", null, new Guid(rosreestrId), manProcId);
        }

        /// <summary>As ContactByID, with the page's flags of the member: notified, its status and its vote.</summary>
        public static string ContactByID(Guid contactId, bool selected, bool registered, bool isNotification, string status, bool canVote)
        {
            // Reuses the three-argument view by parsing its JSON back into a dictionary, then adds
            // or overwrites three keys. The output is the contact view plus isNotification, status
            // and естьПравоГолоса.
            var view = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(ContactByID(contactId, selected, registered));
            view["isNotification"] = isNotification;
            view["status"] = status;
            view["естьПравоГолоса"] = canVote;
            return new JavaScriptSerializer().Serialize(view);
        }

        /// <summary>The procedure's objects of construction: id, name and address.</summary>
        public static string GetBuildersObject(Guid manProcId)
        {
            // building_id is read as a typed field, while name and fulladdress go through the
            // indexer with "as string", so a null column is written as null.
            return new JavaScriptSerializer().Serialize(BuildingBO.GetByManProc(manProcId).Building
                .Select(building => new { id = building.building_id, name = building["name"] as string, address = building["fulladdress"] as string }).ToArray());
        }

        /// <summary>The participants of construction of the object with a claim included by the meeting's date, with a vote.</summary>
        public static string GetBuilderCreditorsForMembers(Guid manProcId, Guid buildingId, DateTime assemblyDate)
        {
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.FinancialOrganization);
            return new JavaScriptSerializer().Serialize(CreditorRegistryBO.GetIncludedByBuildingAndDate(manProcId, buildingId, assemblyDate).Cast<ContactDS.ContactRow>()
                .Select(contact => CreateCreditorViewNotification(contact, status, true, new AmountHolder())).ToArray());
        }

        /// <summary>The participants of construction of the object with a claim included by the meeting's date, to notify.</summary>
        public static string GetBuilderCreditorsForNotification(Guid manProcId, Guid buildingId, DateTime assemblyDate)
        {
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.FinancialOrganization);
            return new JavaScriptSerializer().Serialize(CreditorRegistryBO.GetIncludedByBuildingAndDate(manProcId, buildingId, assemblyDate).Cast<ContactDS.ContactRow>()
                .Select(contact => CreateCreditorViewNotification(contact, status)).ToArray());
        }

        /// <summary>How many participants of construction of the object have a claim included by the date.</summary>
        public static string GetCountBuildersCreditors(Guid manProcId, Guid buildingId, DateTime assemblyDate)
        {
            // The row count is serialized bare, as a number.
            return new JavaScriptSerializer().Serialize(CreditorRegistryBO.GetIncludedByBuildingAndDate(manProcId, buildingId, assemblyDate).Count);
        }

        /// <summary>The co-creditors (claims held together) of the third queue with a claim included by the meeting's date, with a vote.</summary>
        public static string GetGroupClaimsThirdStageForMembers(Guid manProcId, DateTime assemblyDate)
        {
            return GroupClaimCreditorsJson(CreditorRegistryBO.GetIncludedGroupClaimCreditors(manProcId, assemblyDate, 3));
        }

        /// <summary>As GetGroupClaimsThirdStageForMembers, for a builder: the builders' queue (10) first, then the third.</summary>
        public static string GetGroupClaimsBuildersForMembers(Guid manProcId, DateTime assemblyDate)
        {
            return GroupClaimCreditorsJson(CreditorRegistryBO.GetIncludedGroupClaimCreditors(manProcId, assemblyDate, 10), CreditorRegistryBO.GetIncludedGroupClaimCreditors(manProcId, assemblyDate, 3));
        }

        /// <summary>The co-creditors with a claim on the object of construction included by the meeting's date, with a vote.</summary>
        public static string GetGroupClaimsBuildersCreditorsForMembers(Guid manProcId, Guid buildingId, DateTime assemblyDate)
        {
            return GroupClaimCreditorsJson(CreditorRegistryBO.GetIncludedGroupClaimCreditors(manProcId, assemblyDate, 0, buildingId));
        }

        /// <summary>Each creditor once, as a member with a vote.</summary>
        private static string GroupClaimCreditorsJson(params ContactDS.ContactDataTable[] tables)
        {
            string status = CodeAndDescriptionAttribute.GetDescription(StatusRepr.Member);
            // GroupBy keeps the order in which each contact_id is first met across the tables, so
            // the rows of an earlier table lead. The first row of each group becomes the view,
            // with a vote and an empty AmountHolder.
            return new JavaScriptSerializer().Serialize(tables.SelectMany(table => table.Cast<ContactDS.ContactRow>()).GroupBy(contact => contact.contact_id)
                .Select(group => CreateCreditorViewNotification(group.First(), status, true, new AmountHolder())).ToArray());
        }

        /// <summary>
        /// Returns the representatives from GetForProcedureByStatusPartyOwnerWorker, each as a
        /// representative view, in table order.
        /// </summary>
        public static string GetRepresentatives(Guid manProcId)
        {
            AssemblyRepresentativeDS representativesTable = AssemblyRepresentativeBO.GetForProcedureByStatusPartyOwnerWorker(manProcId);
            List<object> representatives = new List<object>();
            foreach (AssemblyRepresentativeDS.AssemblyRepresentativeRow row in representativesTable.AssemblyRepresentative)
            {
                representatives.Add(CreateRepresentativeView(row));
            }
            return new JavaScriptSerializer().Serialize(representatives.ToArray());
        }
        /// <summary>
        /// Returns one representative by id. The first row is taken directly, so the id must exist.
        /// </summary>
        public static string GetRepresentativesByID(Guid representativeID)
        {
            AssemblyRepresentativeDS representativesTable = AssemblyRepresentativeBO.GetByID(representativeID);
            AssemblyRepresentativeDS.AssemblyRepresentativeRow representativeсRow = representativesTable.AssemblyRepresentative[0];
            return new JavaScriptSerializer().Serialize(CreateRepresentativeView(representativeсRow));
        }
        /// <summary>
        /// Lists the document templates offered for a meeting. procedureId is compared below with
        /// procedure-type ids from DBCommon. Groups 14 and 15 are added only for the Неэлектронное
        /// kind, groups 10 and 13 for every kind, and fixed templates for some procedure types come
        /// last.
        /// </summary>
        public static string GetTemplatesByGroup(Guid procedureId, AssemblyType assemblyType)
        {
            //Документы по группе
            List<object> templates = new List<object>();

            if (assemblyType == AssemblyType.Неэлектронное)
            {
                int fourthGroupID = 15;
                int thirdGroupID = 14;
                DocumentGroupValuesDS thirdrsTable = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Common.Util.ConvertLongToGuid(thirdGroupID));
                thirdrsTable.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Common.Util.ConvertLongToGuid(fourthGroupID)));
                // Merging two group tables can bring the same document twice; grouping on
                // document_id keeps the first row for each document. This deduplication works
                // inside each merged pair only, not across the two pairs.
                foreach (DocumentGroupValuesDS.DocumentGroupValuesRow row in thirdrsTable.DocumentGroupValues.GroupBy(d => d.document_id).Select(d => d.First()))
                {
                    templates.Add(new { actionID = row.action_id, typeId = row.document_id, label = row.documentname });
                }
            }

            int ElectrGroupID = 10;
            int MultipleGroupID = 13;
            DocumentGroupValuesDS electrSdsTable = DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Common.Util.ConvertLongToGuid(ElectrGroupID));
            electrSdsTable.Merge(DocumentGroupValuesBO.GetTemplatesByGroupID(procedureId, Common.Util.ConvertLongToGuid(MultipleGroupID)));
            foreach (DocumentGroupValuesDS.DocumentGroupValuesRow row in electrSdsTable.DocumentGroupValues.GroupBy(d => d.document_id).Select(d => d.First()))
            {
                templates.Add(new { actionID = row.action_id, typeId = row.document_id, label = row.documentname });
            }

            var creditorRegistrID = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Remuneration);
            var bankruptcyManagement = DBCommon.GetGuid(DBCommon.ManagerProcedureType.ReorganizationBankrupt);
            var realizationOfLegal = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RealizationOfLegal);
            var restructuringOfInd = DBCommon.GetGuid(DBCommon.ManagerProcedureType.RestructuringOfInd);
            var bankruptcyOfCitizens = DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptcyOfCitizens);
            var inspectionOfRegistry = DBCommon.GetGuid(DBCommon.ManagerProcedureType.InspectionOfRegistry);
            // Each block below is an independent check that adds its fixed templates when
            // procedureId equals that procedure type. Each template is an action id, a document
            // type id built with ConvertLongToGuid, and a label.
            if (procedureId == creditorRegistrID)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1117), typeId = Common.Util.ConvertLongToGuid(10170), label = "Предложение о порядке, сроках и условиях продажи имущества должника (аукцион)" });
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1117), typeId = Common.Util.ConvertLongToGuid(10296), label = "Предложение о порядке, сроках, условиях продажи имущества (публичное предложение)" });
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1117), typeId = Common.Util.ConvertLongToGuid(10304), label = "Предложение о порядке, сроках, условиях продажи имущества (не электронно)" });
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1114), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            if (procedureId == bankruptcyManagement)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1013), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            if (procedureId == restructuringOfInd)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1314), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            if (procedureId == realizationOfLegal)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1224), typeId = Common.Util.ConvertLongToGuid(76), label = "Отчет о деятельности внешнего управляющего в АС" });
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1217), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            if (procedureId == inspectionOfRegistry)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1157), typeId = Common.Util.ConvertLongToGuid(421), label = "Бюллетень для голосования по включению дополнительного вопроса" });
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1152), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            if (procedureId == bankruptcyOfCitizens)
            {
                templates.Add(new { actionID = Common.Util.ConvertLongToGuid(1169), typeId = Common.Util.ConvertLongToGuid(37), label = "Реестр кредиторов" });
            }
            return new JavaScriptSerializer().Serialize(templates);
        }

        /// <summary>
        /// Computes a creditor's secured (FirstAmount) and unsecured (SecondAmount) sums as of the
        /// meeting date from creditorsDs, or returns null. Queue 100 selects part-0 registry rows
        /// and sums building_sum; any other queue selects parts 1 and 2 and sums _sum_rest. Claims
        /// are gathered cumulatively over the creditor's registry rows, so each pass sums every
        /// claim collected so far and the last pass that matches sets the result.
        /// </summary>
        private static AmountHolder GetCreditorClaimFourthStage(Guid manProcId, ContactDS.ContactRow creditor, DateTime assemblyDate, byte очередьТребованияКредитора, CreditorRegistryDS creditorsDs)
        {
            List<CreditorRegistryDS.CreditorRegistryRow> creditorRegistry;
            if (очередьТребованияКредитора == 100)
            {
                creditorRegistry = creditorsDs.CreditorRegistry.Where(cr => cr.contact_id == creditor.contact_id && cr.queue == очередьТребованияКредитора
                        && cr.part == 0).ToList();
            }
            else
            {
                creditorRegistry = creditorsDs.CreditorRegistry.Where(cr => cr.contact_id == creditor.contact_id && cr.queue == очередьТребованияКредитора
                    && (cr.part == 1 || cr.part == 2)).ToList();
            }
            var creditorClaims = new List<CreditorRegistryDS.CreditorClaimRow>();
            // With no registry row for this queue the creditor has no sums, and the callers skip a
            // null result.
            if (creditorRegistry.Count == 0)
                return null;
            decimal? неЗалоговаяСумма = null;
            decimal? залоговаяСумма = null;
            if (очередьТребованияКредитора == 100)
            {
                //Кредиторы для смещения
                foreach (CreditorRegistryDS.CreditorRegistryRow row in creditorRegistry)
                {
                    creditorClaims.AddRange(creditorsDs.CreditorClaim.Where(cc => cc.registry_id == row.registry_id).ToList());
                    // History flags are computed over all claims gathered so far. A registry row
                    // counts as historical only when it has included claims and all of them are
                    // historical. For such a row this pass leaves the sum as it was.
                    CreditorClaimBO.CalculateIsHistoryForBuilding(creditorClaims, assemblyDate, manProcId, creditorsDs);
                    var includeClaim = creditorClaims.Where(c => c.include && (c._is_hist || c.Isexclude_dateNull()) && c.status == 0).ToList();

                    if (includeClaim.Any())
                        row._is_hist = includeClaim.Where(c => !c._is_hist).ToList().Count == 0;
                    else
                        row._is_hist = false;
                    if (!row._is_hist)
                    {
                        // Sums building_sum over part-0, included, status-0 claims entered by the
                        // meeting date. The sum is set only when at least one such claim exists;
                        // otherwise it keeps its earlier value.
                        var attendClaim = creditorClaims.Where(claimRow => claimRow.date_in <= assemblyDate && claimRow._part == 0
                                && claimRow.include && claimRow.status == 0).ToList();
                        if (attendClaim.Any())
                            неЗалоговаяСумма = attendClaim.Sum(claimRow => claimRow.building_sum);
                    }
                }
            }
            else
            {

                foreach (CreditorRegistryDS.CreditorRegistryRow row in creditorRegistry)
                {
                    creditorClaims.AddRange(creditorsDs.CreditorClaim.Where(cc => cc.registry_id == row.registry_id).ToList());
                    // The unsecured sum also requires no exclude date. Example: two matching
                    // part-2 claims with _sum_rest 300 and 200 give 500, while a third claim that
                    // has an exclude date is left out.
                    int неЗалоговаяPart = 2;
                    int ЗалоговаяPart = 1;
                    var includeClaim = creditorClaims.Where(claimRow => claimRow.date_in <= assemblyDate && claimRow._part == неЗалоговаяPart
                                && claimRow.include && claimRow.Isexclude_dateNull() && claimRow.status == 0).ToList();
                    if (includeClaim.Any())
                        неЗалоговаяСумма = includeClaim.Sum(claimRow => claimRow._sum_rest);
                   
                    // Secured claims are not filtered on exclude date, and the sum skips
                    // _non_voting claims. When every matching secured claim is non-voting, the sum
                    // is therefore 0 rather than null.
                    var creditorClaimsЗалоговая = creditorClaims.Where(claimRow => claimRow.date_in <= assemblyDate && claimRow._part == ЗалоговаяPart
                                && claimRow.include && claimRow.status == 0).ToList();
                    if (creditorClaimsЗалоговая.Any())
                        залоговаяСумма = creditorClaimsЗалоговая.Where(claimRow => !claimRow._non_voting).Sum(claimRow => claimRow._sum_rest);

                }

            }

            // An AmountHolder is returned when either side is set, even to 0. The callers then
            // list the creditor only if one side is non-zero.
            if (неЗалоговаяСумма != null || залоговаяСумма != null)
                return new AmountHolder{SecondAmount=неЗалоговаяСумма,FirstAmount = залоговаяСумма};
            return null;
        }

        /// <summary>
        /// Builds one contact view per contact, in input order, with the same flags for all.
        /// </summary>
        private static IList<object> CreateContactViewList(IEnumerable<ContactDS.ContactRow> contacts, bool selected, bool registered)
        {
            IList<object> resultList = new List<object>();
            foreach (ContactDS.ContactRow contact in contacts)
            {
                var co = CreateContactView(contact, selected, registered);
                resultList.Add(co);
            }
            return resultList;
        }

        /// <summary>
        /// Builds the contact view used for lookups. The address comes from the contact's first
        /// address fields with id "0", the name from ContactFullName, and the passport from its raw
        /// columns; the page's flags and isfizic are added.
        /// </summary>
        private static object CreateContactView(ContactDS.ContactRow contact, bool selected, bool registered)
        {
            AddressModel address = new AddressModel
                                       {
                                           улица = new AddressField { id = "0",text = contact.a_address},
                                           город = new AddressField {id ="0",text=contact.city},
                                           индекс = contact.post_index,
                                           субъект = new AddressField{id="0",text=contact.region1},
                                           район = new AddressField(),
                                           дом = "",
                                           корпус = "",
                                           квартира = "",
                                           полныйАдрес = ""

                                       };
            // полныйАдрес is set to "" in the initializer first, because CreateAddressString walks
            // that field too. Left empty it adds nothing, so the result holds only the real parts.
            address.полныйАдрес = CreateAddressString(address);

            // isfizic is true when the INN has 12 characters or the contact type is Fiz. A
            // 10-character INN on a contact of another type gives false.
            var result = new
                                         {
                                             id = contact.contact_id,
                                             name = contact.ContactFullName,
                                             address,
                                             passport = new { Series = contact.passport_series, Num = contact.passport_number, Who = contact.passport_given },
                                             selected,
                                             registered,
                                             isfizic = (contact.inn.Length == 12 || contact.type_id ==  DBCommon.GetGuid(DBCommon.ContactType.Fiz))
                                         };
            return result;
        }
		/// <summary>
		/// Joins the non-empty parts of an address with ", " by walking AddressModel's public
		/// fields through reflection. A value whose type has more than one public field is replaced
		/// by the value of its first field. A string stays itself, because System.String exposes
		/// only one public field, Empty. Example: only two parts "A" and "B" set, everything else
		/// empty, gives "A, B".
		/// </summary>
		private static string CreateAddressString(AddressModel address)
		{
			var result = new StringBuilder();
			var fields = address.GetType().GetFields();
			for (var i = 0; i < fields.Length; i++)
			{
				var field = fields[i];
				var obj = field.GetValue(address);
				// A null field value would make GetType throw here, so every field of the model
				// must hold a string or an object before this runs.
				var objFields = obj.GetType().GetFields();
				if (objFields.Length > 1)
				{
					obj = objFields[0].GetValue(obj);
				}
				if (!String.IsNullOrEmpty(obj.ToString()))
				{
					result.Append(obj + ", ");
				}
			}

			// Each part ends in ", "; Trim drops the last space and Substring the last comma, so
			// "A, B, " becomes "A, B". With no parts the text stays empty.
			string ressult = result.ToString().Trim();
			if (ressult.Length != 0)
				ressult = ressult.Substring(0, ressult.Length - 1);
			return ressult;
		}

        /// <summary>
        /// Builds voting views for the creditors of one table and queue, appending to creditorList
        /// and creditorIdList together so that index i of one matches index i of the other. A
        /// creditor already in creditorIdList is skipped. A creditor whose sums are both missing or
        /// zero is left out.
        /// </summary>
        private static void CreateCreditorViewByStatusForBuilders(ContactDS.ContactDataTable creditors, List<Guid> creditorIdList, List<object> creditorList, string status, Guid manProcId, DateTime assemblyDate, byte очередьТребованияКредитора, CreditorRegistryDS creditorsDs)
        {
            foreach (ContactDS.ContactRow creditor in creditors.Rows)
            {
                if (creditorIdList.IndexOf(creditor.contact_id) == -1)
                {

                    var требованияСумма = GetCreditorClaimFourthStage(manProcId, creditor, assemblyDate, очередьТребованияКредитора, creditorsDs);
                    if (требованияСумма != null && ((требованияСумма.SecondAmount.HasValue && требованияСумма.SecondAmount != 0) || (требованияСумма.FirstAmount.HasValue && требованияСумма.FirstAmount != 0)))
                    {
                        creditorList.Add(CreateCreditorViewNotification(creditor, status, true, требованияСумма));
					    creditorIdList.Add(creditor.contact_id);
                    }
                }
            }
        }
        /// <summary>
        /// Notification counterpart with the same selection and dedup, but the view carries no vote
        /// flag or sums.
        /// </summary>
        private static void CreateCreditorViewByStatusForNotification(ContactDS.ContactDataTable creditors, List<Guid> creditorIdList, List<object> creditorList, string status, Guid manProcID, DateTime assemblyDate, byte очередьТребованияКредитора, CreditorRegistryDS creditorsDs)
        {
            foreach (ContactDS.ContactRow creditor in creditors.Rows)
            {
                if (creditorIdList.IndexOf(creditor.contact_id) == -1)
                {

                    var требованияСумма = GetCreditorClaimFourthStage(manProcID, creditor, assemblyDate, очередьТребованияКредитора, creditorsDs);
                    if (требованияСумма != null && ((требованияСумма.SecondAmount.HasValue && требованияСумма.SecondAmount != 0) || (требованияСумма.FirstAmount.HasValue && требованияСумма.FirstAmount != 0)))
                    {
                        creditorList.Add(CreateCreditorViewNotification(creditor, status));
                        creditorIdList.Add(creditor.contact_id);
                    }
                }
            }
        }
        /// <summary>
        /// Builds the creditor view with vote flag and sums, used for member lists. The address
        /// comes from the contact's first address fields. требованияСумма must not be null, since
        /// both of its amounts are read. The secured sum maps to FirstAmount and the unsecured sum
        /// to SecondAmount.
        /// </summary>
        private static object CreateCreditorViewNotification(ContactDS.ContactRow contact, string status,bool естьПравоГолоса,AmountHolder требованияСумма)
        {
            AddressModel address = new AddressModel
                                       {
                                           индекс = contact.post_index,
                                           субъект = new AddressField {id = "0", text = contact.region1},
                                           район = new AddressField(),
                                           город = new AddressField {id = "0", text = contact.city},
                                           улица = new AddressField {id = "0", text = contact.a_address},
                                           дом = "",
                                           корпус = "",
                                           квартира = "",
                                           полныйАдрес = ""
                                       };
            address.полныйАдрес = CreateAddressString(address);
            // The pattern admits only Latin and Cyrillic letters, whitespace, dots and hyphens. A
            // first or middle name holding digits or other symbols is dropped from the name:
            // lastname "X", firstname "Y." and middlename "1" give "X Y.".
            Regex rx = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");
            StringBuilder fullName=new StringBuilder(contact.lastname);
            if(!String.IsNullOrEmpty(contact.firstname)&& rx.IsMatch(contact.firstname))
                fullName.Append(" " + contact.firstname);
            if (!String.IsNullOrEmpty(contact.middlename) && rx.IsMatch(contact.middlename))
                fullName.Append(" " + contact.middlename);

			var result = new
			{
				id = contact.contact_id,
				name = fullName.ToString(),
				status,
				address,
				passport = new {Series = contact.Ispassport_seriesNull() ? "" : contact.passport_series, Num = contact.Ispassport_numberNull() ? "" : contact.passport_number, Who = contact.Ispassport_givenNull() ? "" : contact.passport_given },
				selected = true,
				registered=false,
				isfizic=(contact.inn.Length == 12 || contact.type_id ==  DBCommon.GetGuid(DBCommon.ContactType.Fiz)),
				естьПравоГолоса,
			    требованияСумма=new {залоговаяСумма=требованияСумма.FirstAmount,неЗалоговаяСумма=требованияСумма.SecondAmount}
			};
			return result;
        }
		/// <summary>
		/// Builds the short view for notifications: no vote, sums, registered or isfizic, and empty
		/// passport fields. The second address (region2, post_index2, city2, a_address2) is used
		/// when any of its fields is non-empty, otherwise the first. With only city2 filled, the
		/// view takes city2 and the empty region2, post_index2 and a_address2, never a mix with the
		/// first address.
		/// </summary>
		private static object CreateCreditorViewNotification(ContactDS.ContactRow contact, string status)
		{
		    bool registeredAddress2 = !(String.IsNullOrEmpty(contact.region2)
                          && String.IsNullOrEmpty(contact.post_index2)
                          && String.IsNullOrEmpty(contact.city2)) 
                        || !String.IsNullOrEmpty(contact.a_address2);
			AddressModel address = new AddressModel
			{
				индекс = registeredAddress2 ? contact.post_index2 : contact.post_index,
				субъект = new AddressField { id = "0", text = registeredAddress2 ?contact.region2:contact.region1 },
				район = new AddressField(),
				город = new AddressField { id = "0", text = registeredAddress2 ?contact.city2:contact.city },
				улица = new AddressField { id = "0", text = registeredAddress2 ?contact.a_address2:contact.a_address },
				дом = "",
				корпус = "",
				квартира = "",
				полныйАдрес = ""
			};
			address.полныйАдрес = CreateAddressString(address);

			Regex rx = new Regex(@"^[a-zA-Zа-яёА-ЯЁ\s\.-]+$");
			StringBuilder fullName = new StringBuilder(contact.lastname);
			if (!String.IsNullOrEmpty(contact.firstname) && rx.IsMatch(contact.firstname))
				fullName.Append(" " + contact.firstname);
			if (!String.IsNullOrEmpty(contact.middlename) && rx.IsMatch(contact.middlename))
				fullName.Append(" " + contact.middlename);
			var result = new
			{
				id = contact.contact_id,
				name = fullName.ToString(),
				status,
				address,
				passport = new { Series ="", Num ="", Who ="" },
				selected = true
			};
			return result;
		}
        /// <summary>
        /// Builds the representative view. The stored address text goes straight into полныйАдрес
        /// with every part empty, the passport text is split by GetPassportData, and the numeric
        /// status is shown as the description of its StatusRepr value.
        /// </summary>
        private static object CreateRepresentativeView(AssemblyRepresentativeDS.AssemblyRepresentativeRow representative)
        {
            AddressModel address = new AddressModel
                                       {
                                           индекс = "",
                                           субъект = new AddressField(),
                                           район = new AddressField(),
                                           город = new AddressField(),
                                           улица = new AddressField(),
                                           дом = "",
                                           корпус = "",
                                           квартира = "",
                                           полныйАдрес = representative.address
                                       };

            // GetPassportData always returns three entries, each filled or empty.
            var passportData = GetPassportData(representative.passport);
            var serial = passportData[0];
            var number = passportData[1];
            var issuer = passportData[2];
            var data = new
            {
                id = representative.repr_id,
                name = representative.name,
                status = CodeAndDescriptionAttribute.GetDescription((StatusRepr)representative.status),
                address,
                passport = new { Series = serial, Num = number, Who = issuer },
                document = representative.document,
                selected = true,
                registered = true
            };
            return data;
        }

        /// <summary>
        /// Splits passport text on a comma followed by whitespace, into at most three parts. Series
        /// and number are accepted only as four and six digits; otherwise the whole text goes into
        /// the issuer slot and the other two stay empty. Example: "1234, 567890, office, unit"
        /// gives "1234", "567890" and "office, unit"; "12 34 567890" gives two empty parts and the
        /// whole text as issuer.
        /// </summary>
        static string[] GetPassportData(string passportData)
        {
            string[] passport = new string[] { "", "", "" };
            var rxPas = new Regex(@",\s");
            var rxSer = new Regex(@"^\d{4}$");
            var rxNum = new Regex(@"^\d{6}$");
            string[] result = rxPas.Split(passportData, 3);
            if (result.Length == 3 && rxSer.IsMatch(result[0]) && rxNum.IsMatch(result[1]))
            {
                for (int i = 0; i < 3; i++)
                {
                    passport[i] = result[i];
                }
            }
            else
                passport[2] = passportData;

            return passport;
        }

        /// <summary>
        /// Получение возможных адресов собрания
        /// </summary>
        /// <param name="managerID"></param>
        /// <param name="debtorID"></param>
        /// <param name="manProcId"></param>
        /// <returns></returns>
        public static string GetDefaultAddressesForAssembly(Guid managerID, Guid debtorID, Guid manProcId)
        {
            // Returns three address choices in a fixed order: the manager's address per
            // default_post_address, the debtor's first address, and the last meeting's address.
            // The last one is null when LastAssemblyAddress finds none.
            Dictionary<string, object> managerAddress = new Dictionary<string, object>();
            managerAddress.Add("typeName", "Адрес АУ");
            managerAddress.Add("address", GetAddress(managerID));
            Dictionary<string, object> deptorAddress = new Dictionary<string, object>();
            deptorAddress.Add("typeName", "Адрес должника");
            deptorAddress.Add("address", GetDebtorAddressModel(debtorID));
            Dictionary<string, object> lastAssemb = new Dictionary<string, object>();
            lastAssemb.Add("typeName", "Адрес предыдущего собрания");
            lastAssemb.Add("address", LastAssemblyAddress(manProcId));
            var serializer = new JavaScriptSerializer();
            return serializer.Serialize(new Dictionary<string, object>[] { managerAddress, deptorAddress, lastAssemb });
        }

        /// <summary>
        /// As the three-argument form, with the previous meeting taken among those of the kind; the debtor's
        /// factual (second) address is added when useWorkedDebtorAddress is "true", its address again as
        /// that of its management when useManagementDebtorAddress.
        /// </summary>
        public static string GetDefaultAddressesForAssembly(Guid managerID, Guid debtorID, Guid manProcId, AssemblyType assemblyType, string useWorkedDebtorAddress, bool useManagementDebtorAddress)
        {
            var serializer = new JavaScriptSerializer();
            // Takes the first row of this kind that has stored JSON, in the order the business
            // object returns rows. Unlike LastAssemblyAddress, a meeting without JSON is passed
            // over for the next one.
            DataRow lastOfKind = AssemblyBO.GetAssembliesByTypeAndManProcID(manProcId, assemblyType).Rows.Cast<DataRow>().FirstOrDefault(row => row["json"] != DBNull.Value);
            var addresses = new List<Dictionary<string, object>>
            {
                new Dictionary<string, object> { { "typeName", "Адрес АУ" }, { "address", GetAddress(managerID) } },
                new Dictionary<string, object> { { "typeName", "Адрес должника" }, { "address", GetDebtorAddressModel(debtorID) } },
                new Dictionary<string, object> { { "typeName", "Адрес предыдущего собрания" },
                    { "address", lastOfKind == null ? null : ((Dictionary<string, object>)serializer.DeserializeObject(lastOfKind["json"].ToString()))["адресСобрания"] } }
            };
            bool worked;
            // bool.TryParse accepts "true" in any letter case. Null, empty or other text leaves
            // the factual address out.
            if (bool.TryParse(useWorkedDebtorAddress, out worked) && worked)
            {
                DeptorDS.DeptorRow row = DeptorBO.GetById(debtorID, null).Deptor[0];
                // The columns are read through the indexer with "as string" and ?? "", so DBNull
                // parts become empty text. The other fields keep whatever the AddressModel
                // constructor gives them.
                var factual = new AddressModel
                {
                    индекс = row["post_index2"] as string ?? "",
                    субъект = new AddressField { id = "0", text = row["region2"] as string ?? "" },
                    город = new AddressField { id = "0", text = row["city2"] as string ?? "" },
                    улица = new AddressField { id = "0", text = row["a_address2"] as string ?? "" }
                };
                factual.полныйАдрес = CreateAddressString(factual);
                addresses.Add(new Dictionary<string, object> { { "typeName", "Фактический адрес должника" }, { "address", factual } });
            }
            // The management entry repeats the debtor's first address under its own label.
            if (useManagementDebtorAddress)
                addresses.Add(new Dictionary<string, object> { { "typeName", "Адрес органа управления должника" }, { "address", GetDebtorAddressModel(debtorID) } });
            return serializer.Serialize(addresses);
        }

        /// <summary>The manager's reception hours: begin and end as "HH:mm" (empty when not set).</summary>
        public static string GetDefaultReceptionTimeJson(Guid managerID)
        {
            // HH:mm gives a 24-hour, two-digit time, so 9:05 in the evening becomes "21:05". A
            // null column gives an empty string.
            ManagerDS.ManagerRow manager = ManagerBO.GetById(managerID, null).Manager[0];
            return new JavaScriptSerializer().Serialize(new
            {
                begin = manager.Isreception_time_beginNull() ? "" : manager.reception_time_begin.ToString("HH:mm"),
                end = manager.Isreception_time_endNull() ? "" : manager.reception_time_end.ToString("HH:mm")
            });
        }

        /// <summary>
        /// Stores the manager's reception hours, given as GetDefaultReceptionTimeJson returns them; longName, the
        /// page's text of the hours, is not kept (the manager holds the times only).
        /// </summary>
        public static void SetDefaultReceptionTime(Guid managerID, string defaultAcceptanceTime, string longName)
        {
            // Parses the begin and end values. A text DateTime.TryParse cannot read, or a
            // non-string value, is stored as NULL, and a time-only text such as "09:30" parses to
            // that time on the current date. Parameters are positional, so managerID fills @p0
            // even though it appears after @p1 and @p2 in the SQL.
            var times = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(defaultAcceptanceTime);
            DateTime begin, end;
            DataAccess.Execute("UPDATE Manager SET reception_time_begin = @p1, reception_time_end = @p2 WHERE manager_id = @p0", null, managerID,
                DateTime.TryParse(times["begin"] as string, out begin) ? (object)begin : DBNull.Value,
                DateTime.TryParse(times["end"] as string, out end) ? (object)end : DBNull.Value);
        }

        /// <summary>
        /// Picks the manager's address by default_post_address: 0 takes the a_* columns, 1 the h_*
        /// columns, 2 only c_address as the street, and any other value nothing. Subject, city and
        /// street are set, with id "0", only when their column is non-null. With no manager row the
        /// model stays as constructed and only its full text is built.
        /// </summary>
        private static AddressModel GetAddress(Guid managerID)
        {
            AddressModel result = new AddressModel();
            ManagerDS ds = ManagerBO.GetById(managerID, null);
            if (ds.Manager.Count > 0)
            {
                ManagerDS.ManagerRow row = ds.Manager[0];
                switch (row.default_post_address)
                {
                    case 0:
                        result.индекс = row.a_index;
                        if (!row.Isa_regionNull())
                        {
                            result.субъект.id = "0";
                            result.субъект.text = row.a_region;
                        }
                        if (!row.Isa_cityNull())
                        {
                            result.город.id = "0";
                            result.город.text = row.a_city;
                        }
                        if (!row.Isa_addressNull())
                        {
                            result.улица.id = "0";
                            result.улица.text = row.a_address;
                        }
                        break;
                    case 1:
                        result.индекс = row.h_index;
                        if (!row.Ish_regionNull())
                        {
                            result.субъект.id = "0";
                            result.субъект.text = row.h_region;
                        }
                        if (!row.Ish_cityNull())
                        {
                            result.город.id = "0";
                            result.город.text = row.h_city;
                        }
                        if (!row.Ish_addressNull())
                        {
                            result.улица.id = "0";
                            result.улица.text = row.h_address;
                        }
                        break;
                    case 2:
                        if (!row.Isc_addressNull())
                        {
                            result.улица.id = "0";
                            result.улица.text = row.c_address;
                        }
                        break;
                    default:
                        break;
                }
            }
            result.полныйАдрес = CreateAddressString(result);
            return result;
        }

        public static string GetManagerWorkAddress(Guid managerID)
        {
            return new JavaScriptSerializer().Serialize(GetAddress(managerID));
        }

        /// <summary>
        /// Reads the debtor's first address (post_index, region1, city, a_address) with the same
        /// null handling as GetAddress. GetDefaultAddressesForAssembly also uses it for the
        /// management entry.
        /// </summary>
        private static AddressModel GetDebtorAddressModel(Guid debtorID)
        {
            AddressModel result = new AddressModel();
            DeptorDS ds = DeptorBO.GetById(debtorID, null);
            if (ds.Deptor.Count > 0)
            {
                DeptorDS.DeptorRow row = ds.Deptor[0];
                result.индекс = row.post_index;
                if (!row.Isregion1Null())
                {
                    result.субъект.id = "0";
                    result.субъект.text = row.region1;
                }
                if (!row.IscityNull())
                {
                    result.город.id = "0";
                    result.город.text = row.city;
                }
                if (!row.Isa_addressNull())
                {
                    result.улица.id = "0";
                    result.улица.text = row.a_address;
                }
            }
            result.полныйАдрес = CreateAddressString(result);
            return result;
        }

        public static string GetDebtorAddress(Guid debtorID)
        {
            return new JavaScriptSerializer().Serialize(GetDebtorAddressModel(debtorID));
        }

        /// <summary>
        /// Returns the debtor's name and its genitive form from StringUtils.GetTextToPadezh; both
        /// stay empty strings when the debtor is not found. The reassignment compiles because both
        /// anonymous objects have the same property names and types in the same order.
        /// </summary>
        public static string GetDebtorName(Guid debtorID)
        {
            var name = new { name = "", genitive = "" };
            DeptorDS ds = DeptorBO.GetById(debtorID, null);
            if (ds.Deptor.Count > 0)
            {
                DeptorDS.DeptorRow row = ds.Deptor[0];
                name = new
                           {
                               name = row.name,
                               genitive = GALRIRIX.GARTARO.Common.StringUtils.GetTextToPadezh(row.name, Padezh.Родительный)
                           };
            }
            return new JavaScriptSerializer().Serialize(name);
        }

        /// <summary>
        /// Получение повестки для процедуры
        /// </summary>
        /// <param name="managerID"> Id арбитражного управляющего</param>
        /// <param name="assemblyType">Only the meetings of this kind (None: all)</param>
        /// <param name="manProcId">The procedure asking; its own meetings stay in the list</param>
        /// <returns></returns>
        public static string GetProceduresAgenda(Guid managerID, AssemblyType assemblyType = AssemblyType.None, Guid manProcId = default(Guid))
        {
            // Builds, for each of the manager's procedures, a title (d_name and p_shortname joined
            // by ", ") and the main issues of its meetings, keyed by the manproc_id text. Missing
            // issue keys get defaults: empty subject and texts, ballot "бюллетень1Простой",
            // counting "От числа присутствующих на собрании", secured votes false, included true,
            // auto issue false. A procedure with no matching meetings still gets an entry with an
            // empty list.
            JavaScriptSerializer jsSerializer = new JavaScriptSerializer();
            IDictionary<string,object> procAgendaMap = new Dictionary<string, object>();
            ManagerProcedureDS procList = ManagerProcedureBO.GetByManagerId(managerID,true,(IDbTransaction)null);
            try
            {
                foreach (ManagerProcedureDS.ManagerProcedureRow procedure in procList.ManagerProcedure)
                {
                    // One meeting query runs per procedure of the manager.
                    var assemblies = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetAssembliesByManProcID(procedure.manproc_id);
                    IList<object> agenda = new List<object>();
                    foreach (AssemblyDS.AssemblyRow assembly in assemblies.Assembly)
                    {
                        // With a kind given, only the meetings of that kind (the procedure's own included).
                        if (assemblyType != AssemblyType.None && !Equals(assembly["type"], (int)assemblyType)) continue;
                        if (!string.IsNullOrEmpty(assembly.json))
                        {
                            // Deserialize returns arrays as ArrayList and objects as
                            // Dictionary<string, object>, which is why основныеВопросы is cast to
                            // ArrayList and each issue to IDictionary.
                            var agendaProcedure = jsSerializer.Deserialize<Dictionary<string, object>>(assembly.json);
                            var agendaIssue = (IDictionary<string, object>)agendaProcedure["вопросы"];
                            var agendaMainIssue = (System.Collections.ArrayList)agendaIssue["основныеВопросы"];
                            var mainIssueList = new List<object>();
                            foreach (var mainIssue in agendaMainIssue.Cast<IDictionary<string, object>>())
                                mainIssueList.Add(new
                                {
                                    subject = mainIssue.ContainsKey("названиеВопроса") ? mainIssue["названиеВопроса"] : "",
                                    votesType =
                                    mainIssue.ContainsKey("типБюллетеня") ? mainIssue["типБюллетеня"].ToString() : "бюллетень1Простой",
                                    votesCalculationType =
                                    mainIssue.ContainsKey("типРасчетаГолосов") ? mainIssue["типРасчетаГолосов"].ToString() : "От числа присутствующих на собрании",
                                    creditorRightAccount =
                                    mainIssue.ContainsKey("учетГолосовЗалогКредиторов") ? mainIssue["учетГолосовЗалогКредиторов"] : (object)false,
                                    decisionText =
                                    mainIssue.ContainsKey("формулировкаРешения") ? mainIssue["формулировкаРешения"] : "",
                                    answerText =
                                    mainIssue.ContainsKey("формулировкаОтвета") ? mainIssue["формулировкаОтвета"] : "",
                                    include =
                                    mainIssue.ContainsKey("включенВповестку") ? mainIssue["включенВповестку"] : (object)true,
                                    autoIssue =
                                    mainIssue.ContainsKey("типСоздания") ? mainIssue["типСоздания"] : (object)false
                                });
                            // The date value is passed through from the stored JSON exactly as it
                            // was deserialized.
                            agenda.Add(new { datetime = agendaProcedure["датаСобрания"], issue = mainIssueList });
                        }
                    }
                    // Dictionary.Add throws on a repeated key, so each manproc_id must appear once
                    // in procList. Any error in the loop is rethrown as BOException, with the
                    // cause kept as its inner exception.
                    procAgendaMap.Add(procedure.manproc_id.ToString(),
                                      new{memberTitle = string.Format("{0}, {1}",procedure.d_name, procedure.p_shortname),
                                      assemblies = agenda});
                }
           } catch(Exception ex)
           {
               throw new GALRIRIX.GARTARO.Data.BOException("Ошибка при формировании повестки всех собраний", ex);
           }

           return jsSerializer.Serialize(procAgendaMap);
        }

        /// <summary>
        /// Returns every stored meeting JSON of the procedure, parsed and re-serialized under its
        /// assembly_id text. Meetings without JSON are left out.
        /// </summary>
        public static string GetProcedureAgendaFull(Guid manProcID)
        {
            var jsSerializer = new JavaScriptSerializer();
            // The length limit starts at 8388608 characters and grows by each meeting's JSON
            // length before that JSON is parsed. By the final Serialize it covers the base plus
            // all stored texts; two meetings of 5000 and 3000 characters raise it by 8000.
            jsSerializer.MaxJsonLength = 8388608;
            IDictionary<string, object> assemblyMap = new Dictionary<string, object>();
            try
            {
                var assemblies = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetAssembliesByManProcID(manProcID);
                foreach (AssemblyDS.AssemblyRow assembly in assemblies.Assembly)
                {
                    if (!string.IsNullOrEmpty(assembly.json))
                    {
                        jsSerializer.MaxJsonLength += assembly.json.Length;
                        log.DebugFormat("Длина JSON:{0}  \nМаксимальная длина JSON:{1}", assembly.json.Length, jsSerializer.MaxJsonLength);
                        var assemblyFull = jsSerializer.Deserialize<Dictionary<string, object>>(assembly.json);
                        assemblyMap.Add(assembly.assembly_id.ToString(), assemblyFull);
                    }
                }

                return jsSerializer.Serialize(assemblyMap);
            }
            catch (Exception ex)
            {
                // Any failure, including an exceeded length limit, is rethrown as BOException with
                // the cause as its inner exception.
                throw new GALRIRIX.GARTARO.Data.BOException("Ошибка при формировании списка собраний для процедуры", ex);
            }
        }
    }
}
