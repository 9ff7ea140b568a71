/*
 * Tests the SharpUtils.AsyncSearch helpers on in-memory DataTables. The first test wraps
 * SynchronousSearcher in a SearchThread inside an AsynchronousDispatcher, sets the search text and
 * waits for matching rows through the OnFindPortion callback. The second calls
 * SynchronousSearcher.Find directly and gathers its portions.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Threading;
using GALRIRIX.GARTARO.SharpUtils.AsyncSearch;
using Xunit;

namespace Services.Tests
{
    public class AsyncSearchTests
    {
        [Fact]
        public void DispatcherHandsFoundRowsOnInPortions()
        {
            DataTable table = new DataTable();
            table.Columns.Add("name");
            for (int i = 0; i < 25; i++) table.Rows.Add("abc" + i);
            // Of the 30 rows, 25 start with abc. The 5 xyz rows must not match, so the expected
            // portions of 10, 10 and 5 add up to 25.
            for (int i = 0; i < 5; i++) table.Rows.Add("xyz" + i);

            List<int> portions = new List<int>();
            using (ManualResetEvent done = new ManualResetEvent(false))
            using (AsynchronousDispatcher dispatcher = new AsynchronousDispatcher(new SearchThread(new SynchronousSearcher(table.Rows))))
            {
                dispatcher.OnFindPortion = (revision, portion) =>
                {
                    // The list is locked because the callback may run off the test thread. After
                    // the third portion the event releases the waiting test.
                    lock (portions) portions.Add(((ICollection)portion).Count);
                    if (portions.Count == 3) done.Set();
                };
                // Uppercase search text against lowercase data checks that matching ignores case.
                // Setting Conditions is what starts the search here.
                dispatcher.Conditions = "ABC";
                Assert.True(done.WaitOne(5000));
            }
            Assert.Equal(new[] { 10, 10, 5 }, portions);
        }

        [Fact]
        public void RowMatchingInTwoColumnsIsFoundOnce()
        {
            DataTable table = new DataTable();
            table.Columns.Add("name");
            table.Columns.Add("city");
            table.Rows.Add("Москвич", "Москва");
            SynchronousSearcher searcher = new SynchronousSearcher();
            // Both columns are searched and both values contain the query, yet the row must come
            // back only once.
            searcher.LoadRows(table.Rows, new List<string> { "name", "city" });

            List<DataRow> found = new List<DataRow>();
            foreach (List<DataRow> portion in searcher.Find("моск")) found.AddRange(portion);

            Assert.Single(found);
        }
    }
}
