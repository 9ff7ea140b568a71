using System;
using System.Text;
using System.Diagnostics;
using GALRIRIX.SyncData;

namespace App.Replication
{
	/// <summary>
	/// A source table paired with a shadow copy, named SYNC_ plus the table name by default, in
	/// which long text and binary values are kept as hashes.
	/// </summary>
	class SyncedTable : SchemaRelations.TableGateway
	{
        public const string SyncPrefix = "SYNC_";

        /// <summary>
        /// Таблица, в которую копируются данные из исходной таблицы с созданием служебных полей.
        /// </summary>
        public SchemaRelations.TableGateway TableCopy { get; protected set; }

        public SyncedTable(DbSync.DatabaseSession table, string table_name) 
            : this(table, table_name, table, SyncPrefix + table_name) 
        {
        }

        public SyncedTable(DbSync.DatabaseSession table, string table_name, DbSync.DatabaseSession table_copy, string table_copy_name) 
            : base(table_name, table)
        {
            // The copy uses the source keys so rows can be matched between the two tables.
            TableCopy = new SchemaRelations.TableGateway(table_copy_name, table_copy);
            //Добавляем ключи:
            TableCopy.SetKeys(Keys);
        }

        /// <summary>
        /// Инициализация данной таблицы в БД, при этом добавляет служебные поля.
        /// </summary>
        public void Resync()
        {
            //Добавляем информацию о колонках:
            TableCopy.SaveColumns(ColumnsSync);
            //Таблица создана на основе исходной, копируем в нее информацию:
            CopyRows();
        }

        /// <summary>
        /// Используется в Синхронизации.
        /// </summary>
        public DbSync.DiffSet Diff { get; protected set; }

        /// <summary>
        /// Запрашивает копия, а значит таблица-копия должна быть инициализированна.
        /// </summary>
        public void BuildDiff()
        {
            // Insert holds rows in the source but not the copy, and Delete holds rows in the copy
            // but not the source.
            Diff = new DbSync.DiffSet();
            //Вычисление: вставляемых строк, обновляемых строках, удаливыых строках:
            Diff.Insert = GetNewRows<RowSyncInsert>(TableCopy);
            Diff.Delete = TableCopy.GetNewRows<RowSyncDelete>(this);
            Diff.Update = GetNewRows(TableCopy);
        }

        /// <summary>
        /// Проверка на идентичность списка строк и колонок.
        /// </summary>
        /// <returns></returns>
        public bool IsInSync()
        {
            //Получаем список строк на синхронизацию:
            BuildDiff();
            //Колонки:
            if (ColumnsSync.Length != TableCopy.ColumnsSync.Length)
                return false;
            // Columns are compared by position, so the same columns in a different order count as
            // out of sync.
            for (int i = 0; i < ColumnsSync.Length; i++)
            {
                if (!ColumnsSync[i].Equals(TableCopy.ColumnsSync[i]))
                    return false;
            }
            // Only true when the columns match and all three diff arrays are empty; BuildDiff
            // always runs first, so Diff is refreshed on every call.
            return (Diff.Insert.Length == 0) && (Diff.Delete.Length == 0) && (Diff.Update.Length == 0);
        }

        /// <summary>
        /// Копирование информации из исходного в копируемую таблицу, при этом происходит вычисление: хеш-значений, при их наличии.
        /// </summary>
        protected void CopyRows()
        {
            int row_count = 0;
            //Копируем данные из исходных таблиц в копируемую:        
            foreach (System.Data.DataRow origin_row in TableSource.Rows)
            {
                System.Data.DataRow copy_row = TableCopy.TableSource.NewRow();
                foreach (ColumnSync col in ColumnsSync)
                {
                    //При добавлении данных: получаем: Hash-значения (если необходимо).
                    copy_row[col.Name] = RowSyncUpdate.GetHashValue(origin_row[col.Name], col.Type);
                }
                TableCopy.TableSource.Rows.Add(copy_row);
                //Чтобы таблицы не переполняли память, при определенном их объеме: сохраняем в БД, очищаем таблицу:
                row_count++;
                // Every 1001 rows the batch is saved and cleared to limit memory; the final
                // UpdateTable saves the rest.
                if (row_count > 1000)
                {
                    Debug.WriteLine("CopyRows(): row_count > 1000");
                    TableCopy.UpdateTable();
                    TableCopy.TableSource.Clear();
                    row_count = 0;
                }
            }
            //Сохраняем в БД:
            TableCopy.UpdateTable();
            System.Diagnostics.Debug.WriteLine("CopyRows()...");
        }

        public override string ToString()
        {
            return string.Format("Table: {0}", Name);
        }

        public string DescribeColumns()
        {
            StringBuilder text = new StringBuilder();
            text.AppendLine(ToString());
            foreach (var e in Columns)
            {
                text.AppendLine("  " + e.ToString());
            }
            return text.ToString();
        }

        public override bool Equals(object obj)
        {
            SyncedTable t = obj as SyncedTable;
            if ((t == null) || (Name != t.Name) || (ColumnsSync.Length != t.ColumnsSync.Length))
                return false;
            //Проверка: столбцов:
            for (int i = 0; i < ColumnsSync.Length; i++)
            {
                // This compares ColumnsSync with the other table's ColumnsSync.
                if (!ColumnsSync[i].Equals(t.ColumnsSync[i]))
                    return false;
            }
            return true;
        }

        public override int GetHashCode()
        {
            // Uses only the name, which agrees with Equals, since equal tables have equal names.
            return this.Name.GetHashCode();
        }
    }
}
