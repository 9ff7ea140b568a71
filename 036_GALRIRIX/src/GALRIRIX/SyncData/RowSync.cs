using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

namespace GALRIRIX.SyncData
{
    /// <summary>
    /// Base for a row-level change; Row holds the current state of the row.
    /// </summary>
    public abstract class RowSync
    {
        public DataRow Row { get; set; }

        public RowSync() { }
        
        public RowSync(DataRow row)
        {
            Row = row;
        }
    }

    /// <summary>
    /// Строка на обавление.
    /// </summary>
    public class RowSyncInsert : RowSync { }

    /// <summary>
    /// Строка на удаление.
    /// </summary>
    public class RowSyncDelete : RowSync { }

    /// <summary>
    /// Строка на обновлние.
    /// </summary>
    public class RowSyncUpdate : RowSync
    {
        public DataRow RowOld { get; protected set; }

        public List<FieldChange> ChangeFields { get; protected set; }

        public RowSyncUpdate(DataRow row_old, DataRow row_new, FieldChange[] change_fields)
        {
            RowOld = row_old;
            Row = row_new;
            ChangeFields = change_fields.ToList();
        }

        /// <summary>
        /// Returns null when every non-key column compares equal, so callers must drop nulls. Key
        /// columns are never compared because they identify the row.
        /// </summary>
        public static RowSyncUpdate GetDiff(DataRow row_old, DataRow row_new, ColumnSync[] Columns)
        {
            var cloumns_keys = Columns.Where(c => c.IsKey).Select(c => c.Name).ToArray();
            List<FieldChange> mask_update = new List<FieldChange>();
            //Проверка на изменение.
            foreach (ColumnSync c in Columns)
            {
                if (cloumns_keys.Contains(c.Name))
                    continue; //Пропускаем, т.к. это ключ.
                object val_old = row_old[c.Name];
                object val_new = row_new[c.Name];
                // Compared through hashes, so a source value matches a hashed copy of it.
                if (RowSyncUpdate.Change(val_old, val_new, c.Type)) //Ячейка была изменена.
                {
                    mask_update.Add(new FieldChange(c, val_new));
                }
            }
            //Строка на обновление: 
            if (mask_update.Count > 0)
                return new RowSyncUpdate(row_old, row_new, mask_update.ToArray());
            else //То строки идентчиные.
                return null;
        }

        /// <summary>
        /// Проверка: было ли значение обновлено.
        /// </summary>
        /// <param name="val_old"></param>
        /// <param name="val_new"></param>
        /// <returns></returns>
        public static bool Change(object val_old, object val_new, ColumnTypeSync column_type)
        {
            //Получаем хешированные значения (если это необходимо):
            object val_old_hash = GetHashValue(val_old, column_type);
            object val_new_hash = GetHashValue(val_new, column_type);
            // Throws when the old value is null and the new one is not, because Equals is called
            // on the old value; DBNull values compare with Equals as usual.
            return !val_old_hash.Equals(val_new_hash);
        }

        /// <summary>
        /// Получить Hash-значение (если заявленно), иначе (т.к. не указанно) возвращает сразу же то значение, каое и задано.
        /// </summary>
        /// <param name="value">Значение для обработки.</param>
        /// <param name="column_type"></param>
        /// <returns></returns>
        public static object GetHashValue(object value, ColumnTypeSync column_type)
        {
            // Null, and any column not marked as hashed, pass through unchanged.
            if ((value == null) || !column_type.IsHash)
                return value;
            byte[] val_bytes = value as byte[];
            // Binary values are always hashed, whatever their length.
            if (val_bytes != null) //Если это byte[]:
                return UtilsDatabase.Hash(val_bytes);
            string val_string = value.ToString();
            // Text of 32 characters or less is kept as it is, so it cannot be confused with a
            // 32-character MD5 hex hash; for example a 40-character string becomes 32 hex digits.
            if (val_string.Length <= 32) //Если длинны менее или равняется 32.
                return value;
            return UtilsDatabase.Hash(val_string);
        }
    }

    /// <summary>
    /// Строка Поля Которого Заменены.
    /// </summary>
    public class FieldChange
    {
        /// <summary>
        /// Столбец который изменен. 
        /// </summary>
        public ColumnSync ChangeColumn { get; set; }

        /// <summary>
        /// На какое значение изменен.
        /// </summary>
        public object NewValue { get; set; }

        /// <summary>
        /// Records a changed non-key column and the value it now has in the new row.
        /// </summary>
        public FieldChange(ColumnSync change_column, object new_value)
        {
            ChangeColumn = change_column;
            NewValue = new_value;
        }
    }
}
