using System;
using System.Data;
using System.Text.RegularExpressions;

namespace GALRIRIX.GARTARO.DBUpdate.AccountCategoryUpdate
{
    /// <summary>
    /// Makes room for the categories an update script inserts: a category the user made under the
    /// id the script now gives a category of the program moves to a new id first, so the script's
    /// INSERT does not meet its key.
    /// </summary>
    public class AccountCategoryIdUpdate
    {
        private static readonly Regex insertRegex = new Regex(@"^INSERT\s+INTO\s+AccountCategory\s*\(\s*category_id\b[^)]*\)\s*VALUES\s*\(\s*['{]?([0-9a-fA-F]{8}-([0-9a-fA-F]{4}-){3}[0-9a-fA-F]{12})", RegexOptions.IgnoreCase);

        public bool IsInsertAccountCategoryCommand(string command)
        {
            return insertRegex.IsMatch(command.Trim());
        }

        public void UpdateCategoryIdIfExist(string command, IDbConnection conn, IDbTransaction transaction)
        {
            Guid categoryId = new Guid(insertRegex.Match(command.Trim()).Groups[1].Value);
            DBUpdateSql.Execute(conn, transaction, "UPDATE AccountCategory SET category_id = @p0 WHERE category_id = @p1", Guid.NewGuid(), categoryId);
        }
    }
}
