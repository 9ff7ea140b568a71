using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// One replica change: its kind, key values, links to related rows, conflicts and whether it
    /// will be written.
    /// </summary>
    public class ObjectSync
    {
        /// <summary>
        /// Сохранять ли в основную базу
        /// </summary>
        public bool IsCommit { get; set; }

        /// <summary>
        /// Описание таблицы и ключей
        /// </summary>
        public TableSimple Table { get; protected set; }

        /// <summary>
        /// Состояние объекта
        /// </summary>
        public RowSync Row { get; protected set; }

        /// <summary>
        /// Значения первычных ключей
        /// </summary>
        public FieldValue[] Keys { get; protected set; }


        /// <summary>
        /// Связанные таблицы
        /// </summary>
        public List<LinkObject> Links { get; protected set; }

        /// <summary>
        /// Конфликты
        /// </summary>
        public List<Conflict> Conflicts { get; set; }



        /// <summary>
        /// Наименование объекта
        /// </summary>
        public string Title { get; internal set; }

        //-------------------

        public bool IsInsert { get { return (Row as RowSyncInsert) != null; } }
        public bool IsDelete { get { return (Row as RowSyncDelete) != null; } }
        public bool IsUpdate { get { return (Row as RowSyncUpdate) != null; } }

        //-------------------

        public ObjectSync(TableSimple table, RowSync row)
        {
            Table = table;
            Row = row;

            // Key values are captured once here; later edits to Row do not update Keys.
            Keys = SchemaRelations.TableGateway.ToFieldValues(row.Row, table.Keys);

            Links = new List<LinkObject>();
            Conflicts = new List<Conflict>();

            // Every change starts accepted; conflict resolution may clear IsCommit.
            IsCommit = true;
        }



        /// <summary>
        /// Точное ли совпадение с предоставленными ключами
        /// </summary>
        /// <param name="keys">Ключи</param>
        /// <returns>Положительный результат, если строки равны</returns>
        public bool EqualByKeys(FieldValue[] keys)
        {
            // Empty or null keys never match, so a table without a key links to nothing.
            if (keys == null || keys.Length == 0) return false;
            foreach (var key in keys)
            {
                // Equals is called on the key value, so a null key value throws rather than
                // returning false.
                if (!key.Value.Equals(Row.Row[key.Field]))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Связана ли указанная таблица с этим контекстом
        /// </summary>
        /// <param name="obj">Объект для проверки</param>
        /// <returns>Результат связи</returns>
        public bool IsLinked(ObjectSync obj)
        {
            LinkObject link = Links.FirstOrDefault(l => l.Table.TableName == obj.Table.TableName);
            // Matches only when this object links to obj's table and obj's row carries the linked
            // key values.
            return ((link != null) && (obj.EqualByKeys(link.KeysChild)));
        }

        /// <summary>
        /// Изменить связанные свойства RowSync
        /// </summary>
        /// <param name="row">Строка вставленного связанного объекта</param>
        public void ChangeLinked(DataRow row)
        {
            LinkObject link = Links.FirstOrDefault(l => l.Table.TableName == row.Table.TableName);
            if (link != null)
            {
                var pk_values = 
                    SchemaRelations.TableGateway.ToFieldValues(row, link.KeysChild.Select(k => k.Field).ToArray());

                // Copies the new row's key values into the link and into the parent columns by
                // position; KeysChild and KeysParent must have equal length.
                for (int i = 0; i < link.KeysChild.Length; i++)
                {
                    link.KeysChild[i].Value = pk_values[i].Value;
                    Row.Row[link.KeysParent[i]] = pk_values[i].Value;
                }
            }
        }
        //-------------

    }

}
