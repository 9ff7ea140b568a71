using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace App.Replication
{
	class RelationInfo
	{
		/// <summary>
        /// Имя родительской таблицы.
        /// </summary>
        public string TableParent { get; set; }

        /// <summary>
        /// Имя дочерней таблицы.
        /// </summary>
        public string TableChild { get; set; }

        /// <summary>
        /// Имя отношения.
        /// </summary>
        public string RelationName { get; set; }

        /// <summary>
        /// Команда обновления при удалении родительской, определяет действия при обновлениии родительской строки.
        /// (CASCADE, SET NULL, SET DEFAULT, NO ACTION}.
        /// </summary>
        public string DeleteRule { get; set; }

        /// <summary>
        /// Команда обновления при обновлении родительской,определяет действия при обновлениии родительской строки. 
        /// </summary>
        public string UpdateRule { get; set; }

        /// <summary>
        /// Коллекция ключевых полей родительской таблицы.
        /// </summary>
        public List<string> KeysParent { get; set; }

        /// <summary>
        /// Коллекция ключевых полей дочерней таблицы.
        /// </summary>
        public List<string> KeysChild { get; set; }

        public RelationInfo(string table_parent, string table_child, string relation_name, string update_rule, string delete_rule)
        {
            KeysParent = new List<string>();
            KeysChild = new List<string>();
            TableParent = table_parent;
            TableChild = table_child;
            RelationName = relation_name;
            UpdateRule = update_rule;
            DeleteRule = delete_rule;
        }

        public string CommandDrop
        {
            get
            {
                // The table name is bracketed but the constraint name is not, so a name with
                // spaces would give invalid SQL.
                return (string.Format("ALTER TABLE [{0}] DROP CONSTRAINT {1};", TableParent, RelationName));
            }
        }
        public string CommandCreate
        {
            get
            {
                // Key order follows the order of the schema rows, so parent and child columns stay
                // paired by position.
                string CommaKeysParent = JoinKeys(KeysParent);
                string CommaKeysChild = JoinKeys(KeysChild);

                StringBuilder Brackets = new StringBuilder();
                KeysParent.ForEach(k => Brackets.Append(k + ", "));

                // The rule texts are inserted as read from the schema, such as CASCADE or NO
                // ACTION.
                return (string.Format("ALTER TABLE [{0}] ADD CONSTRAINT {1} FOREIGN KEY ({2}) REFERENCES {3}({4}) ON UPDATE {5} ON DELETE {6};", TableParent, RelationName, CommaKeysParent, TableChild, CommaKeysChild, UpdateRule, DeleteRule));
            }
        }
        /// <summary>
        /// Получить значения ввиде строки разделенных запятыми.
        /// </summary>
        protected string JoinKeys(List<string> values)
        {
            StringBuilder br = new StringBuilder();
            values.ForEach(k => br.Append(k + ", "));
            // Trims the trailing ", "; with an empty list the result is an empty string, giving
            // "()" in the command.
            return br.ToString().Trim(new char[] { ' ', ',' });
        }

        public override string ToString()
        {
            return TableParent;
        }
	}
}
