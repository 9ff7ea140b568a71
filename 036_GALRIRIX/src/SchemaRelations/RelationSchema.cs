/*
 * Gathers foreign-key relations from an OLE DB schema into RelationInfo objects, merging
 * multi-column keys into one entry. LoadRelations reads the Foreign_Keys rowset and skips rows
 * whose FK table is not among the base tables. Each remaining row goes to AddRelation, which finds
 * or creates the entry and appends one column pair.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using GALRIRIX.SyncData;

namespace SchemaRelations
{
	/// <summary>
	/// Информация о Всех отношениях таблиц.
	/// </summary>
	class RelationSchema
	{
        /// <summary>
        /// Все доступные связи.
        /// </summary>
        public List<App.Replication.RelationInfo> relations;

        /// <summary>
        /// Получить все доступные связи.
        /// </summary>
        public App.Replication.RelationInfo[] Relations
        {
            // Each call builds a new array from the list.
            get { return relations.ToArray(); }
        }

        public RelationSchema()
        {
            relations = new List<App.Replication.RelationInfo>();
        }

        public void AddRelation(string table_parent, string key_parent, string table_child, string key_child, string relation_name, string update_rule, string delete_rule)
        {
            //Проверка: имеется ли уже данная связь:
            var relation = relations.FirstOrDefault(r => (r.TableParent == table_parent) && (r.TableChild == table_child) && (r.RelationName == relation_name));
            // The lookup matches parent, child and name exactly. A row for an existing relation
            // keeps the rules stored when that relation was first created.
            if (relation == null)
            {
                relation = new App.Replication.RelationInfo(table_parent, table_child, relation_name, update_rule, delete_rule);
                relations.Add(relation);
            }
            // Keys are appended in call order, so the two lists stay paired by index. For example,
            // rows A.X→B.P then A.Y→B.Q give KeysParent [X, Y] and KeysChild [P, Q].
            relation.KeysParent.Add(key_parent);
            relation.KeysChild.Add(key_child);
        }
        public App.Replication.RelationInfo[] GetRelationsForTable(string table_name)
        {
            // Matches the parent name ignoring case, unlike the exact match in AddRelation.
            return Relations.Where(r => string.Compare(r.TableParent, table_name, true) == 0).ToArray();
        }

        /// <summary>
        /// Создание на основе схемы из ОЛЕДБ базы данных.
        /// </summary>
        /// <param name="connection"></param>
        /// <returns></returns>
        public static RelationSchema LoadRelations(OleDbConnection connection)
        {
            var list = new RelationSchema();

            //Получаем все имеющиеся таблицы в базе:
            var tables = UtilsDatabase.GetTables(connection);
            //Получаем таблицу-схему отношений:
            var table_contents = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, null);
            foreach (System.Data.DataRow row in table_contents.Rows)
            {
                //Получаем Отношения.
                string table_parent = row["FK_TABLE_NAME"].ToString();
                // The FK side is stored as the parent and the PK side as the child, so
                // CommandCreate alters the referencing table.
                string key_parent = row["FK_COLUMN_NAME"].ToString();
                string table_child = row["PK_TABLE_NAME"].ToString();
                string key_child = row["PK_COLUMN_NAME"].ToString();
                string relation_name = row["FK_NAME"].ToString();
                string delete_rule = row["DELETE_RULE"].ToString();
                string update_rule = row["UPDATE_RULE"].ToString();
                //Проверка: имеются ли в таблицах:
                if (tables.Contains(table_parent))
                {
                    // A row is kept only if its FK table name is an exact, case-sensitive entry in
                    // the GetTables result.
                    list.AddRelation(table_parent, key_parent, table_child, key_child, relation_name, update_rule, delete_rule);
                }
            }

            return list;
        }

        public static RelationSchema LoadRelationsFromConnectionString(string connection_string)
        {
            using (var connection = new OleDbConnection(connection_string))
            {
                connection.Open();
                return RelationSchema.LoadRelations(connection);
            }
        } 
	}
}
