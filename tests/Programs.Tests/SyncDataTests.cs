using System.Data;
using System.Linq;
using GALRIRIX.SyncData;
using Xunit;

namespace Programs.Tests
{
    public class SyncDataTests
    {
        private static DataTable Table()
        {
            var table = new DataTable("Contact");
            var id = table.Columns.Add("id", typeof(int));
            table.Columns.Add("name", typeof(string)).MaxLength = -1;
            table.Columns.Add("phone", typeof(string)).MaxLength = 20;
            table.PrimaryKey = new[] { id };
            return table;
        }

        private static ColumnSync[] Columns(DataTable table)
        {
            return table.Columns.Cast<DataColumn>().Select(c => new ColumnSync(c)).ToArray();
        }

        [Fact]
        public void Update_diff_lists_the_changed_columns_but_never_the_key()
        {
            var table = Table();
            var old = table.Rows.Add(1, "Иванов", "111");
            var now = Table().Rows.Add(2, "Иванов", "222");

            var diff = RowSyncUpdate.GetDiff(old, now, Columns(table));

            Assert.Equal(new[] { "phone" }, diff.ChangeFields.Select(f => f.ChangeColumn.Name));
            Assert.Equal("222", diff.ChangeFields[0].NewValue);
        }

        [Fact]
        public void Long_text_kept_as_its_hash_counts_as_unchanged()
        {
            var master = Table();
            var text = new string('я', 40);
            var old = master.Rows.Add(1, text, "111");
            var now = Table().Rows.Add(1, UtilsDatabase.Hash(text), "111");

            Assert.Null(RowSyncUpdate.GetDiff(old, now, Columns(master)));
        }
    }
}
