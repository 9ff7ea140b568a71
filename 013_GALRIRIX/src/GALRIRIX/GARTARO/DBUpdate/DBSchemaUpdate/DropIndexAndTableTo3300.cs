/*
 * Removes a fixed table together with its "_Data" index from an OLE DB database while the schema
 * is updated to 3.300. The static entry point checks the version and builds an instance holding
 * the caller's connection and transaction. Update then reads the provider's index catalog and,
 * only when that index is listed for the table, drops the index and then the table inside that
 * transaction. Failures surface as DBUpdateException.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.DBSchemaUpdate
{
  /// <summary>
  /// Класс для удаления индексов и таблиц у схемы ДЗ до версии 3.30
  /// </summary>
  public class DropIndexAndTableTo3300
  {
    private IDbConnection _connection = null;
    private IDbTransaction _updateTrans = null;

    public DropIndexAndTableTo3300(IDbConnection conn, IDbTransaction tr)
    {
      this._connection = conn;
      this._updateTrans = tr;
    }

    public static void UpdateDropIndexAndTableTo3300(Version dbVer, IDbConnection conn,
      IDbTransaction updateTrans)
    {
      // System.Version reports Build as -1 when it was not given, so 3.300 passes while 3.300.0
      // does not.
      if (dbVer.Major == 3 && dbVer.Minor == 300 && dbVer.Build < 0)
      {
        DropIndexAndTableTo3300 obj = new DropIndexAndTableTo3300(conn, updateTrans);
        obj.Update();
      }
    }

    public void Update()
    {
      // The catalog lookup below needs an OleDbConnection, so with any other provider the step
      // silently does nothing.
      if (!IsOleDb())
        return;
      try
      {
        OleDbConnection oleDbConnection = _connection as OleDbConnection;
        string tableName = "f_3CF6A2B65F6C4D55848B6C12572F6A20_Data";
        IEnumerable<string> indexListName = GetIndexesList(oleDbConnection, tableName);
        // A missing table yields no matching rows, so after a successful run a second one finds
        // nothing and drops nothing.
        if (indexListName.Contains("_Data"))
        {
          DropIndex("_Data", tableName);
          DropTable(tableName);
        }
      }
      catch (Exception e)
      {
        throw new DBUpdateException("Произошла ошибка при исправлении схемы базы данных.", e);
      }
    }

    private bool IsOleDb()
    {
      return _connection as OleDbConnection != null;
    }

    private IEnumerable<string> GetIndexesList(OleDbConnection oleDbConnection, string table_name)
    {
      // Null restrictions apply no filter, so the whole index catalog comes back and the table is
      // matched in the loop below.
      object[] restrictions = new object[3];
      DataTable table = oleDbConnection.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restrictions);
      List<string> result = new List<string>();
      foreach (DataRow row in table.Rows)
      {
        if (row["TABLE_NAME"].ToString() == table_name)
        {
          string indexKey = row["INDEX_NAME"].ToString();
          result.Add(indexKey);
        }
      }
      return result;
    }

    private void DropIndex(string indexName, string tableName)
    {
      string cmdText = string.Format("DROP INDEX {0} ON {1}", indexName, tableName);
      try
      {
        using (IDbCommand cmd = _connection.CreateCommand())
        {
          cmd.CommandText = cmdText;
          // The command must enlist in the caller's transaction, because a command on a connection
          // with a pending transaction fails without it.
          cmd.Transaction = _updateTrans;
          cmd.ExecuteNonQuery();
        }
      }
      catch(Exception exc)
      {
        throw new DBUpdateException("Произошла ошибка при исправлении индексов схемы базы данных.", exc);
      }
    }

    private void DropTable(string tableName)
    {
      string cmdText = string.Format("DROP TABLE {0}", tableName);
      try
      {
        using (IDbCommand cmd = _connection.CreateCommand())
        {
          cmd.CommandText = cmdText;
          cmd.Transaction = _updateTrans;
          cmd.ExecuteNonQuery();
        }
      }
      catch (Exception exc)
      {
        throw new DBUpdateException("Произошла ошибка при исправлении таблиц схемы базы данных.", exc);
      }
    }
  }
}
