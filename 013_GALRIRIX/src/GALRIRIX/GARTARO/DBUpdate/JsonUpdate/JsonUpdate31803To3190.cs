using System;
using System.Data;
using Newtonsoft.Json.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.JsonUpdate
{
    /// <summary>
    /// Update step of version 3.190: the data of a personal object is a JSON object; an object with
    /// none or with text that is no JSON object gets an empty one.
    /// </summary>
    public class JsonUpdate31803To3190
    {
        public static void UpdatePersonalItem3190(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 190 && versionDB.Build < 0)
                new JsonUpdate31803To3190().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            foreach (DataRow row in DBUpdateSql.Select(conn, updateTrans, "SELECT item_id, json FROM PersonalItem").Rows)
            {
                bool isObject;
                try { isObject = !row.IsNull("json") && JToken.Parse((string)row["json"]) is JObject; }
                catch (Newtonsoft.Json.JsonReaderException) { isObject = false; }
                if (!isObject)
                    DBUpdateSql.Execute(conn, updateTrans, "UPDATE PersonalItem SET json = @p0 WHERE item_id = @p1", "{}", row["item_id"]);
            }
        }
    }
}
