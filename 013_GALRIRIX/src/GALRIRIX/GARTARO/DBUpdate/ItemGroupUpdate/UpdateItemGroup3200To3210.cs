/*
 * Adds one custom item group for each account category of type "G" while upgrading a database to
 * 3.210. The static entry point checks the version and, on a match, creates an instance whose
 * Update calls CreatePersonalPropertyGroups. That method reads the highest report position among
 * existing personal-property groups and loads the categories in name order. It then builds one row
 * per category, with consecutive positions after that maximum, and inserts the rows through a data
 * adapter. Failures while reading categories or inserting are wrapped and rethrown; a failed
 * position query falls back to 0.
 */
using System;
using System.Text;
using System.Data;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using log4net;
using re = System.Text.RegularExpressions;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.DBUpdate.ItemGroupUpdate
{
    public class UpdateItemGroup3200To3210
    {
        private readonly ILog _log = LogManager.GetLogger(typeof(UpdateItemGroup3200To3210));

        /// <summary>
        /// Version.Build is -1 when a Version is made from major and minor only. So this matches
        /// 3.210 with no build part and does nothing for any other value, 3.210.0 included.
        /// </summary>
        public static void UpdateitemGroup3200(Version versionDb, IDbConnection oleDbConnection, IDbTransaction updateTrans)
        {
            if (versionDb.Major == 3 && versionDb.Minor == 210 && versionDb.Build < 0)
            {
                var updateItemGroup3200To3210 = new UpdateItemGroup3200To3210();
                updateItemGroup3200To3210.Update(oleDbConnection, updateTrans);
            }
        }

        /// <summary>
        /// Обновление данных 3 -- 3.210
        /// </summary>
        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
            _log.InfoFormat("Start update ItemGroup {0}", "3.200 -- 3.201");
            //Если в БД версии 3.2 существуют имущество гражданина и пользовательские группы, 
            //то должно создаться по группе на каждую категорию имущества гражданина.
            //Создаем группы только если в базе есть данные
            CreatePersonalPropertyGroups(connection, updateTrans);
        }

        /// <summary>
        /// Получить максимальное значение отображения положения в отчетеб среди групп имущества гражданина
        /// </summary>
        /// <param name="conn">Подключение к базе данных</param>
        /// <returns>Положение группы по тек.категориям имущества гражданина</returns>
        private int GetMaxReportOrderByForPersonalPropertyGroup(IDbConnection conn)
        {
            // Finds the largest report_order_by among personal-property groups by sorting in
            // descending order and keeping one row.
            var strBuilder = new StringBuilder();
            strBuilder.Append("SELECT TOP 1 report_order_by ");
            strBuilder.Append("FROM ItemGroup as IG ");
            strBuilder.Append("WHERE ");
            strBuilder.Append("IG.is_personal_property_group = True ");
            strBuilder.Append("ORDER BY report_order_by DESC");

            int num = 0;
            try
            {
                using (var cmd = conn.CreateCommand())
                {
                    if (conn.GetType() == typeof(Npgsql.NpgsqlConnection))
                    {
                        // PostgreSQL has no TOP clause, so an Npgsql connection gets the text
                        // rewritten to end in LIMIT; every other connection runs it as built.
                        cmd.CommandText = RemoveSqlTopPrefix(strBuilder.ToString());
                    }
                    else
                    {
                        cmd.CommandText = strBuilder.ToString();
                    }
                    object scalar = cmd.ExecuteScalar();
                    // An empty table or a NULL column gives null or DBNull, leaving num at 0, so
                    // the first new group gets position 1.
                    if (scalar != null && !(scalar == DBNull.Value))
                    {
                        // The unboxing cast needs the provider to return an Int32; any other boxed
                        // type throws and is handled by the catch below.
                        num = (int)scalar;
                    }
                }
            }
            catch (Exception ex1)
            {
                // Any failure, whether from the query or the cast, is only logged here, so group
                // creation continues with numbering from 1.
                _log.ErrorFormat("Ошибка при получении максимального номера положения в отчете АУ: {0}", ex1);
                return 0;  //Если не возможно определить возвращаем дефолтное значение
            }
            return num;
        }

        /// <summary>
        /// преобразую запрос к БД с TOP-ом из MS SQLServer к синтаксису PostgreSQL
        /// </summary>
        /// <param name="query">запрос к БД</param>
        /// <returns>возвращает модифицированный запрос, который можно будет выполнять в PostgreSQL</returns>
        private string RemoveSqlTopPrefix(string query)
        {
            // Matching runs on a lowercased copy so TOP is found in any case, but the indices are
            // applied to the original text; for this ASCII query both strings have the same
            // length.
            var m = re.Regex.Match(query.ToLower(), @"top \d+"); //ищу в запросах наличие слова TOP с цифрами в запросе
            if (m.Success)
            {
                //Нашел TOP
                int top = int.Parse(m.Value.Split(' ')[1]); //Выделяю количество требуемых результатов
                // Length + 1 also drops the space after the number. Example: in "SELECT TOP 1
                // report_order_by FROM ..." the match "top 1" starts at 7 with length 5, so six
                // characters are removed, the text becomes "SELECT report_order_by FROM ..." and "
                // LIMIT 1" is appended after the ORDER BY.
                query = query.Remove(m.Index, m.Length + 1); //Вырезаю из запроса подстроку с TOP
                query = string.Format("{0} LIMIT {1}", query, top); // Добавляю в конец запроса подстроку с Limit xx
            }
            return query;
        }

        /// <summary>
        /// Создание пользовательских групп в классификаторе
        /// </summary>
        /// <param name="conn">Подключение</param>
        /// <param name="trans">Транзакция</param>
        private void CreatePersonalPropertyGroups(IDbConnection conn, IDbTransaction trans)
        {
            try
            {
                // Read before the loop so the new groups follow the existing ones: with a maximum
                // of 5 and three categories the rows get 6, 7 and 8.
                int maxReportOrderByForPersonalPropertyItemGroup = this.GetMaxReportOrderByForPersonalPropertyGroup(conn);
                //Получить категории имущества гражданина
                AccountDS itemPropertyCategoryDS = this.GetAccountCategoryByCategoryType(conn, trans, "G");
                ItemGroupDS itemGroupDS = new ItemGroupDS();

                //Создаем группы на каждую категорию имущества гражданина
                foreach (AccountDS.AccountCategoryRow itemPropertyCategoryRow in itemPropertyCategoryDS.AccountCategory)
                {
                    maxReportOrderByForPersonalPropertyItemGroup++;
                    ItemGroupDS.ItemGroupRow newItemGroupRow = ItemGroupBO.NewItemGroupRow(itemGroupDS);
                    newItemGroupRow.name = itemPropertyCategoryRow.category_name;
                    // A new Guid is made for every row and no existing group is looked up by name,
                    // so each call inserts a full new set.
                    newItemGroupRow.group_id = Guid.NewGuid();
                    newItemGroupRow.group_type = 0;
                    newItemGroupRow.iscustom = true;
                    newItemGroupRow.is_personal_property_group = true;
                    newItemGroupRow.kind = 0;
                    newItemGroupRow.showall = false;
                    newItemGroupRow.report_order_by = maxReportOrderByForPersonalPropertyItemGroup;
                    // Adding the row puts it in the Added state, which is what the adapter's
                    // InsertCommand acts on in AddItemGroupInClassifier.
                    itemGroupDS.ItemGroup.AddItemGroupRow(newItemGroupRow);
                }
                // With no categories of type "G", nothing is inserted and no adapter is built.
                if (itemGroupDS.ItemGroup.Count > 0)
                    this.AddItemGroupInClassifier(conn, trans, itemGroupDS);
            }
            catch (Exception ex2)
            {
                // Wraps every failure, including the BOException from the helpers, so the caller
                // sees one error whose inner exception holds the cause.
                throw new Exception("Ошибка при обновлении пользовательских групп для имущества гражданина", ex2);
            }
        }

        /// <summary>
        /// Получить категорию по типу
        /// </summary>
        /// <param name="conn">Подключение</param>
        /// <param name="trans">Транзакция</param>
        /// <param name="categoryType">Тип категории</param>
        /// <returns>Список категорий</returns>
        private AccountDS GetAccountCategoryByCategoryType(IDbConnection conn, IDbTransaction trans, string categoryType)
        {
            string _cmd = "SELECT * FROM AccountCategory WHERE category_type=@category_type ORDER BY category_name";
            try
            {
                using (var dbCommand = conn.CreateCommand())
                {
                    dbCommand.CommandText = _cmd;
                    dbCommand.Transaction = trans;
                    dbCommand.AddWithValue("@category_type", categoryType);
                    AccountDS accountDs = new AccountDS();
                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.SelectCommand = dbCommand;
                    // Maps the adapter's default result name onto the typed AccountCategory table,
                    // so Fill loads the rows that CreatePersonalPropertyGroups iterates.
                    adapter.TableMappings.Add("Table", "AccountCategory");
                    adapter.Fill(accountDs);
                    return accountDs;
                }
            }
            catch (Exception ex)
            {
                throw new BOException(string.Format("Ошибка при получение списка категории типа '{0}'", categoryType), ex);
            }
        }

        /// <summary>
        /// Добавление элемента в классификатор.
        /// </summary>
        /// <param name="conn">Подключение</param>
        /// <param name="trans">Транзакция</param>
        /// <param name="itemGroupDs">Группа имущества</param>
        private void AddItemGroupInClassifier(IDbConnection conn, IDbTransaction trans, ItemGroupDS itemGroupDs)
        {
            var cmdBuilder = new StringBuilder();
            cmdBuilder.Append("INSERT INTO ItemGroup(group_id, name, showall, iscustom, group_type, manproc_id, author, kind, parent_group_id, report_order_by, is_personal_property_group)");
            cmdBuilder.Append(" VALUES (@group_id, @name, @showall, @iscustom, @group_type, @manproc_id, @author, @kind, @parent_group_id, @report_order_by, @is_personal_property_group)");
            try
            {
                using (var dbCommand = conn.CreateCommand())
                {
                    dbCommand.CommandText = cmdBuilder.ToString();
                    dbCommand.Transaction = trans;
                    // Each parameter is bound to the source column of the same name, so the
                    // adapter takes its values from each added row. CreatePersonalPropertyGroups
                    // does not set manproc_id, author or parent_group_id, so those come from
                    // whatever NewItemGroupRow put in the row.
                    dbCommand.AddParameterWithoutValue("@group_id", System.Data.DbType.Guid, 0, "group_id");
                    dbCommand.AddParameterWithoutValue("@name", System.Data.DbType.String, 255, "name");
                    dbCommand.AddParameterWithoutValue("@showall", System.Data.DbType.Boolean, 2, "showall");
                    dbCommand.AddParameterWithoutValue("@iscustom", System.Data.DbType.Boolean, 2, "iscustom");
                    dbCommand.AddParameterWithoutValue("@group_type", System.Data.DbType.Int32, 0, System.Data.ParameterDirection.Input, false, (byte)10, (byte)0, "group_type", DataRowVersion.Original);
                    dbCommand.AddParameterWithoutValue("@manproc_id", System.Data.DbType.Guid, 0, "manproc_id");
                    dbCommand.AddParameterWithoutValue("@author", System.Data.DbType.Guid, 0, "author");
                    dbCommand.AddParameterWithoutValue("@kind", System.Data.DbType.Int32, 0, "kind");
                    dbCommand.AddParameterWithoutValue("@parent_group_id", System.Data.DbType.Guid, 0, "parent_group_id");
                    dbCommand.AddParameterWithoutValue("@report_order_by", System.Data.DbType.Int32, 0, "report_order_by");
                    dbCommand.AddParameterWithoutValue("@is_personal_property_group", System.Data.DbType.Boolean, 2, "is_personal_property_group");
                    IDbDataAdapter adapter = conn.GetAdapter();
                    adapter.InsertCommand = dbCommand;
                    // Maps the default table name to ItemGroup so that Update finds the rows built
                    // in CreatePersonalPropertyGroups.
                    adapter.TableMappings.Add("Table", "ItemGroup");
                    // Update runs InsertCommand once for each added row in the ItemGroup table.
                    adapter.Update(itemGroupDs);
                }
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при создании новой группы.", ex);
            }
        }
    }
}
