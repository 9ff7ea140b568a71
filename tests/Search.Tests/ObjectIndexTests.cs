using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Search;
using Xunit;

namespace Search.Tests
{
    public class ObjectIndexTests : IDisposable
    {
        private readonly string root = Path.Combine(Path.GetTempPath(), "search-tests-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            Directory.Delete(root, true);
        }

        // The search box itself (FullTextSearcher's results) holds WPF images and does not load under Mono.
        [Fact]
        public void ChangedContactIsIndexedAndFoundByAnotherFormOfItsWord()
        {
            string objectsIndex = Path.Combine(root, "Objects");
            // xunit waits after a test for every operation begun under its context, and the
            // listener's queue workers (BackgroundWorker) run until stopped: begin them outside it.
            SynchronizationContext.SetSynchronizationContext(null);
            var listener = new LuceneChangeListener(objectsIndex);
            var contact = new ContactDS().Contact.NewContactRow();
            contact.contact_id = Guid.NewGuid();
            contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person);
            contact.lastname = "Иванов";
            contact.firstname = "Пётр";
            contact.middlename = "Сергеевич";
            contact.ContactFullName = "Иванов Пётр Сергеевич";
            contact.inn = contact.kpp = contact.ogrn = "";
            contact.city = "Москва";
            LuceneObserver.Instance.DataUpdated(SearchResultGroup.Contacts, new List<DataRow> { contact });
            for (int i = 0; i < 100 && !(Directory.Exists(objectsIndex) && !listener.IsBusy); i++)
                Thread.Sleep(200);
            listener.CancelAsync();

            var found = new ObjectSearcher(objectsIndex).Find("Москве", SearchResultGroup.Contacts).Cast<ObjectBase>();

            Assert.Equal(new[] { "Иванов Пётр Сергеевич" }, found.Select(o => o.Document.Get(LuceneBaseWorker.ShowField)));
        }

        [Fact]
        public void ContactOfAnEarlierRunStaysFoundAfterTheNextRun()
        {
            string objectsIndex = Path.Combine(root, "Objects");
            SynchronizationContext.SetSynchronizationContext(null);
            var listener = new LuceneChangeListener(objectsIndex);
            foreach (var name in new[] { "Петров", "Сидоров" })
            {
                var contact = new ContactDS().Contact.NewContactRow();
                contact.contact_id = Guid.NewGuid();
                contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person);
                contact.lastname = contact.ContactFullName = name;
                contact.firstname = contact.middlename = contact.inn = contact.kpp = contact.ogrn = contact.city = "";
                LuceneObserver.Instance.DataUpdated(SearchResultGroup.Contacts, new List<DataRow> { contact });
                // The first run's writer makes the index: search it only once that run is over.
                for (int i = 0; i < 100 && !(Directory.Exists(objectsIndex) && !listener.IsBusy && new ObjectSearcher(objectsIndex).Find(name, SearchResultGroup.Contacts).Count > 0); i++)
                    Thread.Sleep(200);
            }
            listener.CancelAsync();

            Assert.Single(new ObjectSearcher(objectsIndex).Find("Петров", SearchResultGroup.Contacts));
        }

        // Two actions of one procedure share its manager, procedure and debtor ids in their keys; indexing
        // the first again (its delete before the add) leaves the second found and the first once.
        [Fact]
        public void ActionIndexedAgainLeavesTheOtherActionOfItsProcedure()
        {
            string objectsIndex = Path.Combine(root, "Objects");
            SynchronizationContext.SetSynchronizationContext(null);
            var listener = new LuceneChangeListener(objectsIndex);
            var actions = new ViewMngProcActionDS().ViewMngProcAction;
            Guid manager = Guid.NewGuid(), procedure = Guid.NewGuid(), deptor = Guid.NewGuid();
            foreach (var name in new[] { "Инвентаризация", "Собрание" })
            {
                var action = actions.NewViewMngProcActionRow();
                action.action_id = Guid.NewGuid();
                action.manager_id = manager;
                action.procedure_id = procedure;
                action.deptor_id = deptor;
                action.a_name = name;
                action.p_shortname = "КП";
                action.d_name = "Должник";
                actions.AddViewMngProcActionRow(action);
            }
            foreach (var rows in new[] { actions.Rows.Cast<DataRow>().ToList(), new List<DataRow> { actions.Rows[0] } })
            {
                LuceneObserver.Instance.DataUpdated(SearchResultGroup.Action, rows);
                // The queue worker starts a run within a second of its request.
                Thread.Sleep(1500);
                for (int i = 0; i < 100 && !(Directory.Exists(objectsIndex) && !listener.IsBusy); i++)
                    Thread.Sleep(200);
            }
            listener.CancelAsync();

            Assert.Single(new ObjectSearcher(objectsIndex).Find("Собрание", SearchResultGroup.Action));
            Assert.Single(new ObjectSearcher(objectsIndex).Find("Инвентаризация", SearchResultGroup.Action));
        }
    }
}
