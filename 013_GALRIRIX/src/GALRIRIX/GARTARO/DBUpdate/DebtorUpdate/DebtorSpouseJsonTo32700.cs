/*
 * For every debtor whose stored JSON text contains "spouse", parses the JSON and turns each spouse
 * address that is a JSON string into an object holding that text under "aaddress". The JSON is
 * written back only when some address changed. Build < 0 means the version has no build part, so
 * the step runs for 3.270 alone.
 */
using System;
using System.Data;
using Newtonsoft.Json.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.DebtorUpdate
{
    /// <summary>
    /// Update step of version 3.270: each spouse in the debtor's data ("spouses") keeps the address
    /// as an object (DebtorAddress.Address); an address given as plain text becomes {"aaddress": text}.
    /// </summary>
    public class DebtorSpouseJsonTo32700
    {
        public static void UpdateDebtorSpouseAdresses3270(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 270 && versionDB.Build < 0)
                new DebtorSpouseJsonTo32700().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // The LIKE is only a prefilter; NULL json never matches it, so the string cast below
            // never meets DBNull.
            foreach (DataRow row in DBUpdateSql.Select(conn, updateTrans, "SELECT deptor_id, json FROM Deptor WHERE json LIKE @p0", "%spouse%").Rows)
            {
                JObject json;
                try { json = JObject.Parse((string)row["json"]); }
                catch (Newtonsoft.Json.JsonReaderException) { continue; }
                if (!(json["spouses"] is JArray spouses)) continue;
                bool changed = false;
                foreach (var spouse in spouses)
                {
                    // Missing, null and object addresses are passed over, so a second run changes
                    // nothing.
                    if (spouse["address"]?.Type != JTokenType.String) continue;
                    spouse["address"] = new JObject { ["aaddress"] = spouse["address"] };
                    changed = true;
                }
                if (changed) DBUpdateSql.Execute(conn, updateTrans, "UPDATE Deptor SET json = @p0 WHERE deptor_id = @p1", json.ToString(Newtonsoft.Json.Formatting.None), row["deptor_id"]);
            }
        }
    }
}
