/*
 * Four update steps on objects of the estate, each run by its static method only when the database
 * version matches, on the caller's connection and transaction. The 3.210 step copies personal
 * objects into ItemList with is_personal set. The 3.220 and 3.230.1 steps then read those rows and
 * share HasMortgagee: one sets item_deposit where a named mortgagee is found, and the other clears
 * it where none is. The 3.230 step fills a missing location in any ItemList object's JSON from its
 * debtor's address fields and returns the names of the debtors it touched.
 */
using System;
using System.Data;
using Newtonsoft.Json.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.ItemList
{
    /// <summary>
    /// Update step of version 3.210: the objects of the personal property move from PersonalItem
    /// into ItemList, marked personal, and leave PersonalItem.
    /// </summary>
    public class PersonalItemToItemList3200To3210
    {
        public static void UpdatePersonalItem3200(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 210 && versionDB.Build < 0)
                new PersonalItemToItemList3200To3210().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // Rows whose item_id is already in ItemList are not copied, so a repeated run adds no
            // duplicate ids; @p0 sets is_personal to true.
            DBUpdateSql.Execute(conn, updateTrans,
                "INSERT INTO ItemList (item_id, manproc_id, json, author, is_personal) SELECT item_id, manproc_id, json, author, @p0 FROM PersonalItem " +
                "WHERE item_id NOT IN (SELECT item_id FROM ItemList)", true);
            // Runs after the insert, so every row it deletes has an ItemList row with the same
            // item_id.
            DBUpdateSql.Execute(conn, updateTrans, "DELETE FROM PersonalItem WHERE item_id IN (SELECT item_id FROM ItemList)");
        }
    }

    /// <summary>
    /// Update step of version 3.220: a personal object whose data name a mortgagee is pledged.
    /// </summary>
    public class PersonalPropertyUpdateMortgagee32103To32200
    {
        public static void UpdatePersonalPropertyUpdateMortgagee32103To32200(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 220 && versionDB.Build < 0)
                new PersonalPropertyUpdateMortgagee32103To32200().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            // IS NOT TRUE matches both false and NULL, so objects that were never marked are
            // checked too.
            foreach (DataRow row in DBUpdateSql.Select(conn, updateTrans, "SELECT item_id, json FROM ItemList WHERE is_personal AND item_deposit IS NOT TRUE").Rows)
                if (HasMortgagee(row["json"] as string))
                    DBUpdateSql.Execute(conn, updateTrans, "UPDATE ItemList SET item_deposit = @p0 WHERE item_id = @p1", true, row["item_id"]);
        }

        /// <summary>True when the object's data hold a mortgagee with a name; text that is no JSON object holds none.</summary>
        internal static bool HasMortgagee(string json)
        {
            if (string.IsNullOrWhiteSpace(json)) return false;
            try
            {
                // The as cast gives null when mortgagee is missing or is not an object, for
                // example when it is a string.
                var mortgagee = JObject.Parse(json)["mortgagee"] as JObject;
                // {"mortgagee":{"name":"X"}} gives true; an empty or missing name gives false.
                return !string.IsNullOrEmpty((string)mortgagee?["name"]);
            }
            catch (Newtonsoft.Json.JsonReaderException)
            {
                return false;
            }
        }
    }

    /// <summary>
    /// Update step of version 3.230.1: a personal object marked pledged with no mortgagee in its
    /// data is no longer pledged.
    /// </summary>
    public class PersonalPropertyUpdateMortgageeTo32301
    {
        private readonly IDbConnection _conn;
        private readonly IDbTransaction _tr;

        public PersonalPropertyUpdateMortgageeTo32301(IDbConnection conn, IDbTransaction tr)
        {
            _conn = conn;
            _tr = tr;
        }

        public static void UpdateItemListPersonalItemTo32301(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build == 1)
                new PersonalPropertyUpdateMortgageeTo32301(conn, updateTrans).Update();
        }

        public void Update()
        {
            // Only objects now marked pledged are read; each one that HasMortgagee rejects is set
            // to false, one row at a time.
            foreach (DataRow row in DBUpdateSql.Select(_conn, _tr, "SELECT item_id, json FROM ItemList WHERE is_personal AND item_deposit").Rows)
                if (!PersonalPropertyUpdateMortgagee32103To32200.HasMortgagee(row["json"] as string))
                    DBUpdateSql.Execute(_conn, _tr, "UPDATE ItemList SET item_deposit = @p0 WHERE item_id = @p1", false, row["item_id"]);
        }
    }

    /// <summary>
    /// Update step of version 3.230: an object of the estate with no location in its data gets the
    /// debtor's address as its location.
    /// </summary>
    public class ItemListTo32300
    {
        private readonly IDbConnection _conn;
        private readonly IDbTransaction _tr;

        public ItemListTo32300(IDbConnection conn, IDbTransaction tr)
        {
            _conn = conn;
            _tr = tr;
        }

        /// <summary>
        /// bgw may be null, in which case the message is not reported.
        /// </summary>
        public static void UpdateItemList32300(Version versionDB, IDbConnection conn, IDbTransaction updateTrans, System.ComponentModel.BackgroundWorker bgw, int curProgress)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build < 0)
            {
                string message = new ItemListTo32300(conn, updateTrans).Update();
                if (!string.IsNullOrEmpty(message))
                    bgw?.ReportProgress(curProgress, Environment.NewLine + "В объектах конкурсной массы было заполнено поле \"Местоположение объекта\" по следующим должникам:" + Environment.NewLine + message + ".");
            }
        }

        /// <returns>The names of the debtors whose objects got a location, comma separated.</returns>
        public string Update()
        {
            // Keeps each debtor name once and in sorted order, however many of that debtor's
            // objects change.
            var debtors = new System.Collections.Generic.SortedSet<string>();
            // NULLIF turns empty fields into NULL and concat_ws skips NULLs, so post_index '',
            // region1 'R', city NULL and a_address 'A' give "R, A" with no empty gaps; all fields
            // empty give ''. The join covers every ItemList object, personal or not.
            DataTable items = DBUpdateSql.Select(_conn, _tr,
                "SELECT I.item_id, I.json, D.name, concat_ws(', ', NULLIF(D.post_index, ''), NULLIF(D.region1, ''), NULLIF(D.city, ''), NULLIF(D.a_address, '')) AS address " +
                "FROM ItemList I JOIN ManagerProcedure MP ON MP.manproc_id = I.manproc_id JOIN Deptor D ON D.deptor_id = MP.deptor_id");
            foreach (DataRow row in items.Rows)
            {
                JObject json;
                // Empty JSON counts as an empty object, so such an object can still get a
                // location; text that does not parse is left as it is.
                try { json = string.IsNullOrWhiteSpace(row["json"] as string) ? new JObject() : JObject.Parse((string)row["json"]); }
                catch (Newtonsoft.Json.JsonReaderException) { continue; }
                string address = row["address"] as string;
                // A location that is already set is kept; an empty address leaves the object
                // unchanged.
                if (!string.IsNullOrEmpty((string)json["location"]) || string.IsNullOrEmpty(address)) continue;
                json["location"] = address;
                DBUpdateSql.Execute(_conn, _tr, "UPDATE ItemList SET json = @p0 WHERE item_id = @p1", json.ToString(Newtonsoft.Json.Formatting.None), row["item_id"]);
                debtors.Add(Convert.ToString(row["name"]));
            }
            // The result is empty when no object changed, which the caller checks before
            // reporting.
            return string.Join(", ", debtors);
        }
    }
}
