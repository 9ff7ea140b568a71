/*
 * Collects synchronization messages as text, forwards each new line to subscribers, and turns a
 * synchronized object into a Russian sentence describing what happened to it. WriteLine appends to
 * an in-memory buffer exposed through Log and then raises EventAppendInLog. WriteObjectLog looks
 * up the object's table settings in the list given to the constructor. When that table is marked
 * for logging, it builds the line from three parts: an event verb agreed with the table's
 * grammatical gender, the object's title, and a reason taken from the object's conflicts.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GALRIRIX.SyncData
{
    public sealed class Logger
    {
        #region Fields

        /// <summary>
        /// Per-table log settings; when null, WriteObjectLog writes nothing.
        /// </summary>
        private List<TableInfo> list_table_info;
        private StringBuilder log = new StringBuilder();

        #endregion

        #region Properties

        public string Log { get { return log.ToString(); } }

        #endregion

        #region Events

        public delegate void DelegateAppendInLog(string text);
        /// <summary>
        /// Raised after the text is stored, with the line as passed, without the newline that the
        /// buffer adds.
        /// </summary>
        public event DelegateAppendInLog EventAppendInLog;

        #endregion

        #region Constructor

        public Logger(List<TableInfo> list_table_info)
        {
            this.list_table_info = list_table_info;
        }

        #endregion

        #region Methods

        internal void WriteLine(string text)
        {
            log.AppendLine(text);
            if (EventAppendInLog != null)
            {
                EventAppendInLog(text);
            }
        }

        internal void WriteObjectLog(ObjectSync obj)
        {
            TableInfo table_info;

            if (list_table_info == null)
            {
                return;
            }
            // Table names are matched case-insensitively, and the first matching entry wins.
            table_info = list_table_info.FirstOrDefault(t => string.Compare(t.Name, obj.Table.TableName, true) == 0);
            // Tables without settings, tables not flagged WriteInLog, and tables with an empty
            // TitleOne are skipped silently.
            if (table_info == null || !table_info.WriteInLog || string.IsNullOrEmpty(table_info.TitleOne))
            {
                return;
            }

            String obj_title = _GetObjectTitle(table_info, obj);
            String conflicts_title = _GetConflictsTitle(obj);

            StringBuilder sb_editor = new StringBuilder();
            sb_editor.Append(" - ");
            sb_editor.Append(obj_title);
            if (!string.IsNullOrEmpty(conflicts_title))
            {
                sb_editor.Append(", ");
                sb_editor.Append(conflicts_title);
            }

            // Example for a She-gender insert that was not committed because of a key conflict: "
            // - не добавлена <title>, так как в основной базе уже есть такой объект".
            this.WriteLine(sb_editor.ToString());
        }

        private string _GetObjectTitle(TableInfo table_info, ObjectSync obj)
        {
            if (obj == null)
            {
                return string.Empty;
            }
            if (table_info == null)
            {
                // A null table_info comes from the missing-link case in _GetConflictsTitle, where
                // the linked object's own table has to be looked up.
                table_info = list_table_info.FirstOrDefault(t => string.Compare(t.Name, obj.Table.TableName, true) == 0);
            }
            if (table_info == null)
            {
                return string.Empty;
            }

            String event_title = this._GetEventTitle(table_info, obj);
            String title_descr = obj.Title ?? string.Empty;

            // When the event title is empty, the result still starts with a space.
            return string.Format("{0} {1}", event_title, title_descr);
        }

        private string _GetEventTitle(TableInfo table_info, ObjectSync obj)
        {
            String txt_description = string.Empty;

            // The three checks run in sequence without else, so if several flags are set the last
            // match decides the verb: update over delete over insert.
            if (obj.IsInsert)
            {
                if (table_info.Gender == Gender.He)
                {
                    txt_description = "добавлен";
                }
                else if (table_info.Gender == Gender.She)
                {
                    txt_description = "добавлена";
                }
                else if (table_info.Gender == Gender.It)
                {
                    txt_description = "добавлено";
                }
            }

            if (obj.IsDelete)
            {
                if (table_info.Gender == Gender.He)
                {
                    txt_description = "удален";
                }
                else if (table_info.Gender == Gender.She)
                {
                    txt_description = "удалена";
                }
                else if (table_info.Gender == Gender.It)
                {
                    txt_description = "удалено";
                }
            }

            if (obj.IsUpdate)
            {
                if (table_info.Gender == Gender.He)
                {
                    txt_description = "обновлен";
                }
                else if (table_info.Gender == Gender.She)
                {
                    txt_description = "обновлена";
                }
                else if (table_info.Gender == Gender.It)
                {
                    txt_description = "обновлено";
                }
            }

            // No flag set, or a gender outside the three handled values, leaves the description
            // empty, so no verb and no negation are written.
            if (string.IsNullOrEmpty(txt_description))
            {
                return string.Empty;
            }

            if (!obj.IsCommit)
            {
                // Uncommitted changes are negated, e.g. "обновлена" becomes "не обновлена".
                txt_description = txt_description.Insert(0, "не ");
            }

            return txt_description;
        }

        private string _GetConflictsTitle(ObjectSync obj)
        {
            // был объект а теперь его нет
            if (obj.Conflicts.Count(c => c is ConflictUpdateRowDeleted) > 0)
            {
                return "так как в основной базе удален объект";
            }

            // он был объектом а теперь обновлен
            if (!obj.IsCommit && obj.Conflicts.Count(c => c is ConflictUpdateFieldClash) > 0)
            {
                return "так как в основной базе обновился объект";
            }

            if ((obj.Conflicts.Count(c => c is ConflictInsertMissingLink) > 0))
            {
                // Only the first missing-link conflict is described, and its linked object is
                // titled through its own table settings.
                ConflictInsertMissingLink conf1 = (ConflictInsertMissingLink)obj.Conflicts.First(c => c is ConflictInsertMissingLink);
                string conflicts_title = this._GetObjectTitle(null, conf1.NewObject);
                // If the linked object yields no title, the checks fall through to the key-exists
                // case.
                if (!string.IsNullOrEmpty(conflicts_title))
                {
                    return string.Format("будет дополнительно {0} так как его нет в основной базе", conflicts_title);
                }
            }

            if (!obj.IsCommit && obj.Conflicts.Count(c => c is ConflictInsertKeyExists) > 0)
            {
                return "так как в основной базе уже есть такой объект";
            }

            return string.Empty;
        }

        #endregion
    }
}
