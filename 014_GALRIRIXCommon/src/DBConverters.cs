using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Odbc;
using System.Data.OleDb;


namespace GALRIRIX.Common
{
  /// <summary>
  /// Конвертер в OleDB параметров SQL
  /// </summary>
  public class DBConverters
  {
    /// <summary>
    /// Конвертировать SQL Parameter в 'odbc'
    /// </summary>
    /// <param name="sqlprm"></param>
    /// <returns></returns>
    public static OdbcParameter
      ConvertSQLParameterToOdbc(SqlParameter sqlprm)
    {
      // Copies name, DbType, size and value only; direction, precision and scale are not carried
      // over.
      OdbcParameter odbcprm = new OdbcParameter();
      odbcprm.ParameterName = sqlprm.ParameterName;
      odbcprm.DbType = sqlprm.DbType;
      odbcprm.Size = sqlprm.Size;
      odbcprm.Value = sqlprm.Value;
      return odbcprm;
    }

    /// <summary>
    /// Конвертировать коллекцию параметров
    /// </summary>
    /// <param name="sqlparams"></param>
    /// <returns></returns>
    public static System.Collections.ArrayList
      ConvertSQLParametersToOdbc(System.Collections.ArrayList sqlparams)
    {
      System.Collections.ArrayList odbcparams = new System.Collections.ArrayList();
      // Every item must be a SqlParameter; any other item throws an InvalidCastException during
      // the cast.
      foreach (SqlParameter s_prm in sqlparams)
      {
        odbcparams.Add(ConvertSQLParameterToOdbc(s_prm));
      }
      return odbcparams;
    }

    /// <summary>
    /// Конвертировать текст where
    /// </summary>
    /// <param name="where"></param>
    /// <param name="sqlparams"></param>
    /// <returns></returns>
    public static string
      ConvertSQLWhereToOdbc(string where, System.Collections.ArrayList sqlparams)
    {
      string where_res = where;
      foreach (SqlParameter s_prm in sqlparams)
      {
        // Plain text replacement of every occurrence, not token aware. ODBC placeholders are
        // positional, so parameter order must match their order in the text. If one name is a
        // prefix of another, as with @id and @id2, replacing @id first leaves "?2".
        where_res = where_res.Replace(s_prm.ParameterName.ToString(), "?");
      }
      return where_res;
    }

    /// <summary>
    /// Конвертировать SQL Parameter в 'OleDb'
    /// </summary>
    /// <param name="sqlprm"></param>
    /// <returns></returns>
    public static OleDbParameter
      ConvertSQLParameterToOleDb(SqlParameter sqlprm)
    {
      OleDbParameter oleprm = new OleDbParameter();
      // The name is copied as is, including any "@" prefix.
      oleprm.ParameterName = sqlprm.ParameterName;
      oleprm.DbType = sqlprm.DbType;
      oleprm.Size = sqlprm.Size;
      oleprm.Value = sqlprm.Value;
      return oleprm;
    }

    /// <summary>
    /// Конвертировать коллекцию параметров
    /// </summary>
    /// <param name="sqlparams"></param>
    /// <returns></returns>
    public static System.Collections.ArrayList
      ConvertSQLParametersToOleDb(System.Collections.ArrayList sqlparams)
    {
      System.Collections.ArrayList oleparams = new System.Collections.ArrayList();
      foreach (SqlParameter s_prm in sqlparams)
      {
        oleparams.Add(ConvertSQLParameterToOleDb(s_prm));
      }
      return oleparams;
    }
  }
}
