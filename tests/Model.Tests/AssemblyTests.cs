/*
 * Integration tests that run against a local PostgreSQL database through the shared static
 * DBCommon.g_Connection. The class fixture opens that connection, and the test class constructor
 * then saves a manager, a debtor and a procedure of that debtor. The tests build on that
 * procedure: they save a creditor meeting through AssemblyAdapter with a JSON agenda, or enter
 * registry claims or read the procedure row, and then check the text or JSON that the model code
 * produces from the stored data.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Assembly;
using GALRIRIX.GARTARO.Model.Assembly.JsonFactory;
using Npgsql;
using ParticipantRecords;
using Xunit;

namespace Model.Tests
{
    /// <summary>Opens g_Connection on the local test database that scripts/db.sh prepares.</summary>
    public class DatabaseFixture
    {
        /// <summary>
        /// xUnit builds this fixture once for AssemblyTests, before the first test constructor
        /// runs.
        /// </summary>
        public DatabaseFixture()
        {
            // The connection is a static shared by all callers, so an open one is reused and a new
            // one is opened only when it is missing or not open.
            if (DBCommon.g_Connection == null || DBCommon.g_Connection.State != ConnectionState.Open)
            {
                var conn = new NpgsqlConnection("Host=localhost;Port=5432;Database=gartaro;Username=gartaro;Password=gartaro");
                conn.Open();
                DBCommon.g_Connection = conn;
            }
        }
    }

    public class AssemblyTests : IClassFixture<DatabaseFixture>
    {
        /// <summary>
        /// Both ids are filled in by the constructor and read by every test, since each saved
        /// record hangs off this manager and procedure.
        /// </summary>
        private readonly Guid managerId;
        private readonly Guid manProcId;

        /// <summary>
        /// xUnit creates a new instance for each test, so each test saves its own manager, debtor
        /// and procedure rows.
        /// </summary>
        public AssemblyTests(DatabaseFixture fixture)
        {
            var managers = new ManagerDS();
            var manager = ManagerBO.NewManagerRow(managers);
            manager.lastname = "Петров";
            manager.firstname = "Иван";
            manager.middlename = "Сергеевич";
            managers.Manager.AddManagerRow(manager);
            ManagerBO.Update(managers);
            // The id is read from the row after Update has saved it.
            managerId = manager.manager_id;

            var deptors = new DeptorDS();
            deptors.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptors));
            // Count - 1 addresses the row added on the line above, which gets its name after it
            // joins the table.
            deptors.Deptor[deptors.Deptor.Count - 1].name = "ООО Ромашка";
            var deptorId = DeptorBO.Create(deptors);

            var procedures = new ManagerProcedureDS();
            var procedure = ManagerProcedureBO.NewManagerProcedureRow(procedures);
            procedures.ManagerProcedure.AddManagerProcedureRow(procedure);
            procedure.manager_id = managerId;
            procedure.deptor_id = deptorId;
            // The Konkurs procedure type is what the first test's memberTitle check depends on:
            // the debtor name followed by ", КП".
            procedure.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.Konkurs);
            procedure.procedure_start = new DateTime(2024, 3, 1);
            manProcId = ManagerProcedureBO.Create(procedures);
        }

        /// <summary>
        /// Builds one agenda question in the dictionary shape the meeting JSON uses. Only the
        /// title, the включенВповестку flag and the принятоеРешение text vary; every other key has
        /// a fixed value.
        /// </summary>
        private static object Question(string title, bool included, string decision)
        {
            return new Dictionary<string, object>
            {
                ["названиеВопроса"] = title, ["статусВопроса"] = "", ["типРасчетаГолосов"] = "От числа присутствующих на собрании",
                ["учетГолосовЗалогКредиторов"] = false, ["типБюллетеня"] = "бюллетень1Простой", ["формулировкаРешения"] = "",
                ["формулировкаОтвета"] = new object[0], ["включенВповестку"] = included, ["принятоеРешение"] = decision
            };
        }

        /// <summary>A held meeting of the procedure with its agenda, saved through the adapter.</summary>
        private AssemblyAdapter SaveMeeting(object[] main, object[] additional, object[] requests)
        {
            // AssemblyID is already available after construction and is written into the JSON's
            // idСобрания, so the JSON and the adapter name the same meeting.
            var meeting = new AssemblyAdapter(manProcId, new DateTime(2024, 5, 20));
            // The status block sets собраниеПроведено to true and собраниеНеСостоялось to false;
            // the three lists go under основныеВопросы, дополнительныеВопросы and заявки.
            meeting.Json = new JavaScriptSerializer().Serialize(new Dictionary<string, object>
            {
                ["idСобрания"] = meeting.AssemblyID.ToString(),
                ["датаСобрания"] = "2024-05-20T10:00:00",
                ["началоОзнакомленияСМатериалами"] = "2024-05-10T09:00:00", ["окончаниеОзнакомленияСМатериалами"] = "2024-05-17T18:00:00",
                ["началоРегистрации"] = "2024-05-20T09:30:00", ["окончаниеРегистрации"] = "2024-05-20T09:55:00",
                ["статусСобрания"] = new Dictionary<string, object> { ["собраниеПроведено"] = true, ["собраниеНеСостоялось"] = false },
                ["вопросы"] = new Dictionary<string, object> { ["основныеВопросы"] = main, ["дополнительныеВопросы"] = additional, ["заявки"] = requests }
            });
            // Type is set before CreateToDB so the meeting is saved as a creditor assembly.
            meeting.Type = AssemblyType.CreditorAssembly;
            meeting.CreateToDB();
            return meeting;
        }

        [Fact]
        public void SavedMeetingGivesItsAgendaToTheMeetingPages()
        {
            // The second question is not included on the agenda; the test checks that it still
            // reaches the pages.
            SaveMeeting(new[] { Question("Отчет конкурсного управляющего", true, ""), Question("Продажа имущества", false, "") },
                        new object[0], new object[0]);

            // The agenda JSON is keyed by the procedure id as a string, with each procedure
            // holding its meetings under "assemblies".
            var agenda = (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(JsonDBFactory.GetProceduresAgenda(managerId));

            var procedure = (Dictionary<string, object>)agenda[manProcId.ToString()];
            Assert.Equal("ООО Ромашка, КП", procedure["memberTitle"]);
            var meeting = (Dictionary<string, object>)((object[])procedure["assemblies"])[0];
            var issues = (object[])meeting["issue"];
            Assert.Equal(2, issues.Length);
            Assert.Equal("Отчет конкурсного управляющего", ((Dictionary<string, object>)issues[0])["subject"]);
            // The excluded question is still listed, with include false, so the agenda given to
            // the pages is not filtered by inclusion.
            Assert.Equal(false, ((Dictionary<string, object>)issues[1])["include"]);
        }

        [Fact]
        public void DecisionsAreNumberedOnAcrossIncludedQuestionsAndEveryRequest()
        {
            var saved = SaveMeeting(
                new[] { Question("Отчет", true, "Принять отчет к сведению"), Question("Продажа", false, "—"), Question("Комитет", true, "Комитет не образовывать") },
                new[] { Question("Оценка", true, "Утвердить оценку") },
                new[] { Question("Заявка", false, "Включить вопрос") });

            // Reloading by id means the checks read what was stored in the database, not the
            // adapter that saved it.
            var meeting = new AssemblyAdapter(saved.AssemblyID);

            Assert.True(meeting.Done);
            // Worked case: the included main questions "Отчет" and "Комитет" become 1 and 2, and
            // the excluded "Продажа" is skipped. The request, though not included, becomes 3, and
            // the additional question becomes 4. TrimEnd drops the final line break before the
            // split on Environment.NewLine.
            Assert.Equal(new[] { "1. Принять отчет к сведению", "2. Комитет не образовывать", "3. Включить вопрос", "4. Утвердить оценку" },
                         meeting.GetNumeratedAgendaText().TrimEnd().Split(new[] { Environment.NewLine }, StringSplitOptions.None));
        }
            /// <summary>A creditor with one claim of the queue and part, included on the date.</summary>
        private void EnterClaim(string name, byte queue, byte part, decimal sum, DateTime dateIn)
        {
            // Saves a contact for the creditor's name, with every other name and address column
            // set to an empty string, then a registry line and one included claim in a single
            // dataset.
            var contacts = new ContactDS();
            var contact = ContactBO.NewContactRow(contacts);
            contacts.Contact.AddContactRow(contact);
            contact.lastname = name;
            contact.firstname = contact.middlename = "";
            contact.post_index = contact.region1 = contact.city = contact.a_address = "";
            contact.post_index2 = contact.region2 = contact.city2 = contact.a_address2 = "";
            var contactId = ContactBO.Create(contacts);
            var ds = new CreditorRegistryDS();
            var line = CreditorRegistryBO.NewCreditorRegistryRow(ds);
            line.manproc_id = manProcId;
            line.contact_id = contactId;
            line.queue = queue;
            line.part = part;
            ds.CreditorRegistry.AddCreditorRegistryRow(line);
            var claim = CreditorClaimBO.NewCreditorClaimRow(ds);
            // The claim takes registry_id from the line after the line has been added to the
            // table.
            claim.registry_id = line.registry_id;
            claim.manproc_id = manProcId;
            claim.claim_sum = sum;
            claim.include = true;
            claim.date_in = dateIn;
            ds.CreditorClaim.AddCreditorClaimRow(claim);
            CreditorClaimBO.Create(ds, "", null);
        }

        [Fact]
        public void NotificationPackListsTheThirdQueueCreditorsIncludedByTheMeetingDate()
        {
            // The meeting has an empty agenda; only its id and date matter to the notification
            // pack.
            var meeting = SaveMeeting(new object[0], new object[0], new object[0]);
            EnterClaim("Банк", 3, 1, 1000m, new DateTime(2024, 4, 1));
            EnterClaim("Поставщик", 3, 2, 500m, new DateTime(2024, 4, 2));
            // This claim's date_in falls after the meeting date, so the pack must leave it out.
            EnterClaim("Поздний", 3, 2, 700m, new DateTime(2024, 6, 1));

            // The collector takes the meeting id and date as strings; Participants is a JSON array
            // of creditors, each with a "name".
            var pack = (ParticipantList<string>)new NotifyPackContentCollector(new Dictionary<string, string>
            {
                ["idСобрания"] = meeting.AssemblyID.ToString(), ["датаСобрания"] = "2024-05-20"
            }).GetContent();

            var names = new List<string>();
            foreach (Dictionary<string, object> creditor in (object[])new JavaScriptSerializer().DeserializeObject(pack.Participants))
                names.Add((string)creditor["name"]);
            // Only the two claims dated before the meeting are expected, with the part-2 creditor
            // listed ahead of the part-1 one.
            Assert.Equal(new[] { "Поставщик", "Банк" }, names);
        }

        [Fact]
        public void FoundationNamesTheCourtOnceInTheGenitive()
        {
            // The court contact is saved with only lastname set; its id is put on the procedure
            // row in memory and is not saved back.
            var courts = new ContactDS();
            var court = ContactBO.NewContactRow(courts);
            courts.Contact.AddContactRow(court);
            court.lastname = "Арбитражный суд города Москвы";
            var row = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure[0];
            row.contact_id = ContactBO.Create(courts);
            // With appointFoundation false, the expected wording starts from the court's decision
            // ("Решением").
            row.appointFoundation = false;
            row.verdict_def_id = "А40-1/2024";
            var foundation = new System.Text.StringBuilder();

            new AssemblyAdapter(manProcId, new DateTime(2024, 5, 20)).GetFoundation(row, foundation);

            // The court name is expected in the genitive ("Арбитражного суда"), once, followed by
            // the procedure start from the constructor formatted with ToShortDateString under the
            // current culture, then "г." and the case number.
            Assert.Equal("Решением Арбитражного суда города Москвы от " + new DateTime(2024, 3, 1).ToShortDateString() + "г. по делу № А40-1/2024", foundation.ToString());
        }

        [Fact]
        public void AppraisedCostWithADecimalCommaKeepsItsValueUnderADotCulture()
        {
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            // Under en-US the comma is the group separator, so a plain double.Parse of "1500,50"
            // would give 150050 rather than 1500.5.
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("en-US");
            try
            {
                var share = new Dictionary<string, object>
                {
                    ["cost_appraiser"] = "1500,50", ["name"] = "Доля в ООО", ["report_string"] = "", ["address"] = new Dictionary<string, object> { ["text"] = "" }
                };
                var items = new GALRIRIX.GARTARO.Model.Auction.AuctionAdapter(manProcId).GetListPersonalItem(
                    new Dictionary<string, object> { ["Shares"] = new object[] { share } }, new List<Dictionary<string, object>>(), "Shares", "Акции");

                // The expected 1500.5 shows that the decimal comma was read as a decimal point,
                // not as a group separator.
                Assert.Equal(1500.5, ((Dictionary<string, object>)items[0]["kmobject"])["ОценочнаяСтоимость"]);
            }
            finally
            {
                // The thread's culture is restored even if the assertion fails, so later tests on
                // this thread run under the culture they started with.
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }
    }
}
