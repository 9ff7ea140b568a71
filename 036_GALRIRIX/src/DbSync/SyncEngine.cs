/*
 * Reconciles a list of changes taken from a replica with a master database: conflict finders run
 * repeatedly until a full pass finds nothing, then each change gets a readable title. The
 * constructor stores the databases, the change list and the table metadata, and builds four
 * built-in finders plus any extra finder types; every finder holds this engine as Master and uses
 * its row lookup methods. Synchronize first attaches links from changed parent rows to child
 * tables using the master's relations, then loops the finders, and finally fills titles from the
 * master's TableInfo templates. Linked rows are looked up in the master first and in the replica's
 * group data second.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Text.RegularExpressions;
using GALRIRIX.SyncData;
using App.Replication;
using App.ReplicaGroups;
using SchemaRelations;

namespace DbSync
{
	internal class SyncEngine
	{
		public SyncDatabase MasterDb;
		public GroupedDatabase ReplicaDb;
		
		public List<ObjectSync> ReplicaChanges;
		public List<TableSimple> Tables;
		public FinderConflicts[] Finders;
		
		public ObjectSync[] ListObjectsChanges
		{
			get
			{
				// Recomputed on each read and holds only changes marked IsCommit.
				return this.ReplicaChanges.Where(o => o.IsCommit).ToArray();
			}
		}
		
		/// <summary>
		/// Инициализация синхроинзации
		/// </summary>
		/// <param name="master_db">БД куда необходимо положить изменения</param>
		/// <param name="replica_db">БД откуда необходимо взять изменения</param>
		/// <param name="change_in_replica">Список изменений в репликации</param>
		/// <param name="tables">Метаданные о таблицах</param>
		public SyncEngine(SyncDatabase master_db, GroupedDatabase replica_db, List<ObjectSync> change_in_replica, List<TableSimple> tables, Type[] custom_finders)
		{
			this.MasterDb = master_db;
			this.ReplicaDb = replica_db;
			
			this.ReplicaChanges = change_in_replica;
			this.Tables = tables;
			
			this.Finders = CreateFinders(custom_finders);
		}
		
		protected FinderConflicts[] CreateFinders(Type[] custom_finders)
		{
			List<FinderConflicts> result = new List<FinderConflicts>
			{
				new FinderConflictsDelete(this),
				new FinderConflictsUpdate(this),
				new FinderConflictsInsertMissingLink(this),
				new FinderConflictsInsertKeyExists(this),
			};
			
			if (custom_finders != null)
			{
				foreach (Type tr in custom_finders)
				{
					// Each custom type needs a parameterless constructor and receives the engine
					// through Master afterwards; a type not derived from FinderConflicts gives
					// null here and the next line throws.
					var finder = Activator.CreateInstance(tr) as FinderConflicts;
					finder.Master = this;
					result.Add(finder);
				}
			}
			
			return result.ToArray();
		}
		
		/// <summary>
		/// Обработка конфликтов
		/// </summary>
		public void Synchronize()
		{
			this.fill_dependens();
			
			bool has_conflicts = false;
			int count = 0;
			// Resolving a conflict can create new ones for other finders, so the whole set reruns
			// until a pass finds nothing; the counter throws SyncException on the 1001st pass.
			do 
			{
				has_conflicts = false;
				foreach (FinderConflicts f in Finders)
				{
					foreach (Conflict c in f.Find())
					{
						has_conflicts = true;
						c.Resolve();
					}
				}
				
				count++;
				if (count > 1000) 
				{
					throw new SyncException("Произошло зацикливание при синхронизации, обратитесь к разработчикам");
				}
			}
			while (has_conflicts);
			
			fill_title();
		}
		
		
		/// <summary>
		/// Заполнение заголовка объекта
		/// </summary>
		void fill_title()
		{
			foreach(ObjectSync obj in this.ReplicaChanges)
			{
				//Получим метаданные таблицы
				TableInfo table_info = MasterDb.ListTableInfo.FirstOrDefault(t => string.Compare(t.Name, obj.Table.TableName, true) == 0);
				obj.Title = this.fill_title(obj, table_info);
			}
		}
		
		/// <summary>
		/// Формирует заголовок объекта
		/// </summary>
		string fill_title(ObjectSync obj, TableInfo table_info)
		{
			// With no metadata or no template the title is an empty string.
			if (table_info == null || string.IsNullOrEmpty(table_info.TitleOne)) return string.Empty;
			
			string result = table_info.TitleOne;
			
			//Сформируем таблицы связи
			PlaceholderRef[] refs = get_reference(table_info.TitleOne, obj);
			for (int i = 0; i < refs.Length; i++)
			{
				//Ищем ссылку
				if (string.IsNullOrEmpty(refs[i].Table)) {
					if (obj.Row != null && obj.Row.Row.Table.Columns.Contains(refs[i].Field)) {
						object o = obj.Row.Row[refs[i].Field];
						string v = UtilsDatabase.FormatObject(o, refs[i].Format);
						// Replace changes every occurrence of the same placeholder text at once.
						result = result.Replace(refs[i].Text, v);
					}
					continue;
				}
				
				
				// A link may already come from the relation syntax in get_reference; otherwise the
				// first link added by fill_dependens whose table name matches exactly, with case
				// counted, is used.
				if (refs[i].Link == null)
				{	
					refs[i].Link = obj.Links.FirstOrDefault(l => string.Compare(refs[i].Table, l.Table.TableName) == 0);
				}
				if (refs[i].Link == null) continue;
				
				// Placeholders whose link, row or field cannot be found stay in the title
				// unchanged.
				DataRow row = this.FindLinkedRow(refs[i].Link);
				if (row == null || !row.Table.Columns.Contains(refs[i].Field)) continue;
				
				object value = row[refs[i].Field];
				string value1 = UtilsDatabase.FormatObject(value, refs[i].Format);
				result = result.Replace(refs[i].Text, value1);
			}

			return result;
		}
		
		/// <summary>
		/// Добавляет в список ссылки родителей, чтобы знать какой родитель подтянул таблицу
		/// </summary>
        void fill_dependens()
		{
			RelationInfo[] relations = this.MasterDb.Relations.Relations;
			foreach(RelationInfo r in relations)
			{
				// First throws if the child table of a relation is missing from Tables.
				var table = this.Tables.First(t => t.TableName == r.TableChild);
				var objects = this.ReplicaChanges.Where(o => o.Table.TableName == r.TableParent);
				foreach (ObjectSync obj in objects)
				{
					FieldValue[] vals = TableGateway.ToFieldValues(obj.Row.Row, r.KeysParent.ToArray());
					if (vals == null) continue;
					
					//Если ключ заполнен не полностью, то пропускаем
					if(vals.Count(k => k.Value == null || k.Value is DBNull) != 0) continue;
					
					List<FieldValue> keys = new List<FieldValue>();
					for (int i = 0; i < vals.Length; i++) {
						// Child key i is paired with parent value i, so both key lists must be in
						// matching order. Example: a relation from Orders(Id) to Lines(OrderId)
						// gives an Orders change with Id 5 a link to Lines where OrderId equals 5.
						keys.Add(new FieldValue(r.KeysChild[i], vals[i].Value));
					}
					obj.Links.Add(new LinkObject(table, r.KeysParent.ToArray(), keys.ToArray()));
				}
			}
		}
		
		
		/// <summary>
		/// Парсинг из строки шаблона для заголовка
		/// </summary>
		/// <param name="text"></param>
		/// <param name="obj"></param>
		private PlaceholderRef[] get_reference(string text, ObjectSync obj)
        {
			List<PlaceholderRef> result = new List<PlaceholderRef>();	
			// Each bracketed token is one placeholder of the form
			// [Table(parentCol:childCol).Field:Format]. Example: [Client(ClientId:Id).Name] gives
			// table Client, field Name and a link to Client where Id equals this row's ClientId;
			// [Date:d] gives field Date with format d and no table.
			foreach (Match m in Regex.Matches(text, @"\[[^]]+\]")) {
				string value = m.Value.Replace("[", "").Replace("]", "");
				
				string table = "(?<table>[^.()]+)";
				string relation = "(?<relation>[^.]+)";
				string field = "(?<field>[^.:]+)";
				string format = "(?<format>[^.]+)";
				string expr = string.Format(@"({0}(\({1}\))?\.)?{2}(\:{3})?", table, relation, field, format);
				
				Match m1 = Regex.Match(value, expr);
				
				var info = new PlaceholderRef
				{
					Text = m.Value,
					Table = m1.Groups["table"].Value.ToString(),
					Field = m1.Groups["field"].Value.ToString(),
					Format = m1.Groups["format"].Value.ToString(),
				};
				
				
				string relation_text = m1.Groups["relation"].Value.ToString();
				if (!string.IsNullOrEmpty(relation_text))
				{
					Match m2 = Regex.Match(relation_text, @"(?<parent_id>[^:]+)\:(?<child_id>[^:]+)");
					string parent_id = m2.Groups["parent_id"].Value.ToString();
					string child_id = m2.Groups["child_id"].Value.ToString();
					
					// A link is built only when both ids are present and the changed row has the
					// parent column; the table lookup ignores case and throws if the table is not
					// in Tables.
					if (!string.IsNullOrEmpty(parent_id) && !string.IsNullOrEmpty(child_id) && obj.Row.Row.Table.Columns.Contains(parent_id))
					{
						object obj_value = obj.Row.Row[parent_id];
						TableSimple table_info = this.Tables.First(t => string.Compare(t.TableName, info.Table, true) == 0);
						info.Link = new LinkObject(table_info, new string[] { parent_id },	new FieldValue[] { new FieldValue(child_id, obj_value) });
					}
				}
				
				result.Add(info);
			}
			return result.ToArray();
		}
		
		/// <summary>
		/// True when an insert in the given list matches the link's child key values.
		/// </summary>
		internal bool HasInsertedRow(IEnumerable<ObjectSync> list_insert, LinkObject link)
		{
			return this.FindInsertedRow(list_insert, link) != null;
		}
		
		internal bool ExistsInMaster(SyncDatabase master_db, LinkObject link)
		{
			return this.FindMasterRow(master_db, link) != null;
		}
		
		/// <summary>
		/// Получает строку данных, которая вставлена в главную БД по связи
		/// </summary>
		/// <param name="link"></param>
		public DataRow FindLinkedRow(LinkObject link)
		{
			DataRow result = this.FindMasterRow(MasterDb, link);
			if (result == null){
				result = this.get_row(ReplicaDb, link);
			}
			return result;
		}
			
		/// <summary>
		/// Получает из ленты, ключевую строки
		/// </summary>
		/// <param name="link"></param>
		public DataRow FindInsertedRow(IEnumerable<ObjectSync> list_insert, LinkObject link)
		{
			// Only insert changes to the link's table are considered, and they are compared by the
			// link's child key values through EqualByKeys.
			List<ObjectSync> result = list_insert
				.Where(o => o.IsInsert 
				       && o.Table.TableName == link.Table.TableName)
				.ToList();	
			
			var x = result.FirstOrDefault(o => o.EqualByKeys(link.KeysChild));
			return x == null ? null : x.Row.Row;
		}
		
		/// <summary>
		/// Searches whichever SyncDatabase it is given; FindLinkedRow passes the master.
		/// </summary>
		public DataRow FindMasterRow(SyncDatabase replica_db, LinkObject link)
		{
			TableGateway db1 = replica_db.FindTable(link.Table.TableName);
			return db1.FindRowByValues(link.KeysChild);	
		}
		
		/// <summary>
		/// Получает строку, котора описана в связи
		/// </summary>
		/// <param name="link"></param>
		public DataRow get_row(GroupedDatabase replica_db, LinkObject link)
		{
			// Looks in the replica's grouped data for the link's table and matches on the child
			// key values.
			TableGateway db = replica_db.FindGroup(link.Table.TableName);
			return db.FindRowByValues(link.KeysChild);
		}
		
		
		
		#region Класс - полезная нагрузка таблицы, для вывода заголовка
		
		/// <summary>
		/// One parsed placeholder: Text is the full bracketed token that the title replaces, and
		/// Link, when set, locates the row that supplies Field.
		/// </summary>
		public class PlaceholderRef
		{
			string text;
			string table;
			string field;
			string format;
			LinkObject link;
			
			public string Text
			{
				get { return text; }
				set { text = value; }
			}
			
			public string Table
			{
				get { return table; }
				set { table = value; }
			}
			
			public string Field
			{
				get { return field; }
				set { field = value; }
			}
			
			public string Format
			{
				get { return format; }
				set { format = value; }
			}
			
			public LinkObject Link
			{
				get { return link; }
				set { link = value; }
			}
		}
		
		#endregion Класс - полезная нагрузка таблицы, для вывода заголовка
	}
}
