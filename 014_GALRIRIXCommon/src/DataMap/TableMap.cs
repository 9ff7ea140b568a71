/*
 * Describes database tables and their columns as linked structures used to build SQL parameters
 * and SQL text. A DatabaseDescription holds a chain of TableDList objects, and each table pushes
 * itself onto the front of that chain when it is constructed. Each TableDList holds a singly
 * linked chain of UFieldD columns, and every field constructor appends the field to the table it
 * is given. Field subclasses mark keys and foreign keys, and a foreign key holds the table it
 * points to. Fields and tables serialize their links, so serializing one object carries along the
 * objects it references.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Text;
using System.Collections;

namespace GALRIRIX.Common.DataMap
{
	/// <summary>
	/// Parent links form a chain that ends in null. ContainTable and GetTables both start the walk
	/// at this table itself.
	/// </summary>
	[Serializable()]
	public abstract class ITableD : ISerializable
	{
		public abstract ITableD Parent{ get;}
		public abstract string Name{ get;}
		public abstract string LName{ get;}
		public abstract string Description{ get;}
		
		public abstract System.Collections.IEnumerable Fields{ get;}

		public abstract void GetObjectData(SerializationInfo info, StreamingContext context);

		public bool ContainTable(string TName)
		{
			ITableD t = this;
			while (t != null)
			{
				if (TName == t.Name) return true;
				t = t.Parent;
			}
			return false;
		}

		/// <summary>
		/// Adds this table's name and each ancestor's name as both key and value. Names already
		/// present are skipped, because Hashtable.Add throws on a duplicate key.
		/// </summary>
		public void GetTables(Hashtable TableNames)
		{
			ITableD t = this;
			while (t != null)
			{
				if (!TableNames.ContainsKey(t.Name))
					TableNames.Add(t.Name, t.Name);
				t = t.Parent;
			}
		}
	}

	// UFieldD

	[Serializable()]
	public class UFieldD : ISerializable
	{
		/// <summary>
		/// _table and _next are set only by TableDList.Add, never by these constructors.
		/// </summary>
		internal ITableD _table;
		internal UFieldD _next;

		private string _SourceColumn;
		private string _ParameterName;
		
		protected string _Description = "";
		private SqlDbType _dbType;
		private int _size;

		public UFieldD()
		{}

		public UFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size)
		{
			list.Add(this);
			
			this._SourceColumn = _SourceColumn;
			this._ParameterName = "@" + _SourceColumn;
			this._dbType = _dbType;
			this._size = _size;
		}

		public UFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size, string description)
		{
			list.Add(this);

			this._SourceColumn = _SourceColumn;
			this._ParameterName = "@" + _SourceColumn;
			this._dbType = _dbType;
			this._size = _size;
			this._Description = description;
		}

		public UFieldD(TableDList list, string _SourceColumn, string _ParameterName, SqlDbType _dbType, int _size)
		{
			list.Add(this);
			
			this._SourceColumn = _SourceColumn;
			this._ParameterName = _ParameterName;
			this._dbType = _dbType;
			this._size = _size;
		}

		public string Name{ get { return _SourceColumn; } }

		/// <summary>
		/// Requires the field to belong to a table. For example, column Code in table Item gives
		/// Item.Code.
		/// </summary>
		public string FullName{ get { return this._table.Name + "." + _SourceColumn; } }
		
		public string ParameterName{ get { return _ParameterName; } }

		public string Description{ get{ return this._Description; } }
		public SqlDbType DbType{ get { return this._dbType; } }
		public int Size{ get { return this._size; } }

		/// <summary>
		/// Creates a new SqlParameter on every read, with the column set as its source column.
		/// </summary>
		public SqlParameter SqlParameter{ get { return new SqlParameter(this._ParameterName, this._dbType, this._size, this._SourceColumn); } }

		public void AppendParameterEquation(StringBuilder text)
		{
			text.Append(this.Name).Append("=").Append(this.ParameterName);
		}

		public ITableD Table { get { return _table; } }

		#region ISerializable Members

		/// <summary>
		/// Type and size are written as strings. The constructor below parses the type name back
		/// with Enum.Parse and reads the size with GetInt32, which converts the string. The next
		/// field and the table are written as well, so the rest of the chain travels with a single
		/// field.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("_SourceColumn", this._SourceColumn);
			info.AddValue("_ParameterName", this._ParameterName);
			info.AddValue("_dbType", _dbType.ToString());
			info.AddValue("_size", _size.ToString());
			info.AddValue("_Description", _Description);
			info.AddValue("_next", this._next);
			info.AddValue("_table", _table);
		}

		protected UFieldD (SerializationInfo info, StreamingContext context)
		{
			_SourceColumn = info.GetString("_SourceColumn");
			_ParameterName = info.GetString("_ParameterName");
			_dbType = (SqlDbType)Enum.Parse(typeof(SqlDbType), info.GetString("_dbType"));
			_size = info.GetInt32("_size");
			_Description = info.GetString("_Description");
			this._next = (UFieldD)info.GetValue("_next", typeof(UFieldD));
			this._table = (ITableD)info.GetValue("_table", typeof(ITableD));
		}
		#endregion
	}

	/// <summary>
	/// Walks a field chain through _next. A null _cut means the position before the first field, so
	/// Current is null until MoveNext is called. After the last field _cut becomes null again, and
	/// a further MoveNext starts over at the first field.
	/// </summary>
	public class FieldDEnumerator : IEnumerator
	{
		private UFieldD _first;
		private UFieldD _cut;

		public FieldDEnumerator(UFieldD _first)
		{
			this._first = _first;
			this._cut = null;
		}
		#region IEnumerator Members

		public object Current
		{
			get
			{
				return _cut;
			}
		}

		public void Reset()
		{
			this._cut = null;
		}

		public bool MoveNext()
		{
			this._cut = (_cut == null ? this._first: _cut._next) ;
			return (_cut != null);
		}

		#endregion
	}

	/// <summary>
	/// Tables are kept newest first, because each TableDList constructor pushes itself onto the
	/// head. When names repeat, FindTableByName returns the most recently constructed table, and it
	/// returns null when none match.
	/// </summary>
	public class DatabaseDescription
	{
		internal TableDList first_table;

		public TableDList FindTableByName(string name)
		{
			TableDList ft = first_table; 
			while (ft != null)
			{
				if (ft.Name == name) return ft;
				ft = ft.next_table;
			}
			return null;
		}
	}
   
	// A TableD implementation made out of a simple linked list of UFieldD
	[Serializable()]
	public class TableDList : ITableD, IEnumerable
	{
		private UFieldD first_field;
		private UFieldD last_field;

		private TableDList _Parent;
		internal TableDList next_table;
		private string _Name;
		private string _ObjectName;
		private string _LName;

		/// <summary>
		/// Links the new table into dbd immediately, so constructing a table is enough to make it
		/// findable. The _OName argument is what Description returns.
		/// </summary>
		public TableDList(DatabaseDescription dbd, TableDList _parent, string _Name, string _LName, string _OName)
		{
			this._Name = _Name;
			this._LName = _LName;
			_Parent = _parent;
			_ObjectName = _OName;
			next_table = dbd.first_table;
			dbd.first_table = this;
		}

		/// <summary>
		/// Appends at the tail in constant time through last_field. Clearing map._next means that a
		/// field already in a chain loses its former successors when it is added again.
		/// </summary>
		public void Add(UFieldD map)
		{
			if (first_field == null)
				first_field = map;

			map._next = null;
			map._table = this;
			if (last_field != null)
				last_field._next = map;

			last_field = map;
		}

		/// <summary>
		/// Behaves like Add(UFieldD) after a cast, which throws InvalidCastException for any object
		/// that is not a UFieldD. Calls whose argument has static type UFieldD bind to the typed
		/// overload instead.
		/// </summary>
		public void Add(object obj)
		{
			UFieldD map = (UFieldD)obj;
			if (first_field == null)
				first_field = map;

			map._next = null;
			map._table = this;
			if (last_field != null)
				last_field._next = map;

			last_field = map;
		}


		public override ITableD Parent{ get { return _Parent; } }
		public override string Name{ get { return _Name; } }
		public override string Description{ get { return _ObjectName; } }
		public override string LName{ get{ return _LName; } }

		/// <summary>
		/// Fields returns the table itself, and enumeration through GetEnumerator yields the fields
		/// in the order they were added.
		/// </summary>
		public override IEnumerable Fields{ get { return this; } }

        #region IEnumerable Members
        public IEnumerator GetEnumerator()
		{
			return new FieldDEnumerator(this.first_field);
		}
        #endregion
        #region Find
        /// <summary>
        /// Performs a linear search on the exact column name and returns null when it is absent.
        /// With duplicate names, the first field added wins.
        /// </summary>
        public UFieldD FindFieldByName(string name)
		{
			foreach (UFieldD f in this)
			{
				if (f.Name == name) return f;
			}
			return null;
		}
        #endregion
        #region ISerializable Members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("_parent", this._Parent);
			info.AddValue("_Name", this._Name);
			info.AddValue("_LName", this._LName);
			info.AddValue("_ObjectName", this._ObjectName);
			info.AddValue("_last", last_field);
			info.AddValue("_first", this.first_field);
		}

		/// <summary>
		/// Names, parent and the field chain are restored; the link to the next table is
		/// not read back here.
		/// </summary>
		protected TableDList(SerializationInfo info, StreamingContext context)
		{
			_Name = info.GetString("_Name");
			_LName = info.GetString("_LName");
			_ObjectName = info.GetString("_ObjectName");
			this._Parent = (TableDList)info.GetValue("_parent", typeof(TableDList));
			this.first_field = (UFieldD)info.GetValue("_first", typeof(UFieldD));
			this.last_field = (UFieldD)info.GetValue("_last", typeof(UFieldD));
		}
        #endregion
    }

	// Primary Key class
	[Serializable()]
	public class KFieldD : UFieldD
	{
		public KFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size) :
			base(list, _SourceColumn, _dbType, _size)
		{}

		/// <summary>
		/// Returns the first field, in enumeration order, whose runtime type is KFieldD or derived
		/// from it, or null if there is none. Every item in e must be a UFieldD, because the
		/// foreach casts each one.
		/// </summary>
		static public KFieldD FindFirst( IEnumerable e )
		{
			Type kfield_type = typeof(KFieldD);
			foreach ( UFieldD f in e )
			{
				Type cur = f.GetType();
				if (cur.IsSubclassOf(kfield_type) || kfield_type == cur)
					return (KFieldD)f;
			}
			return null;
		}

		protected KFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}

	// Primary Key class
	[Serializable()]
	public class PKGuidFieldD : KFieldD
	{
		/// <summary>
		/// Declares a uniqueidentifier column with size 16, the byte length of a GUID.
		/// </summary>
		public PKGuidFieldD(TableDList list, string _SourceColumn) :
			base(list, _SourceColumn, SqlDbType.UniqueIdentifier, 16 )
		{
		}

		protected PKGuidFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}

	// Primary Key and Foreign key field class
	[Serializable()]
	public class PFKGuidFieldD : PKGuidFieldD, ForeignKey
	{
		// ForeignKey implementation:

		private ITableD _linkTo;
		public ITableD LinkTo{ get{ return _linkTo; } }

		/// <summary>
		/// The description is assigned after the base constructors run, because the key
		/// constructors take no description.
		/// </summary>
		public PFKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description) :
			base(list, _SourceColumn)
		{
			_Description = description;
			_linkTo = link_to;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("link_to", this._linkTo);
		}

		/// <summary>
		/// The link is read back as TableDList, so here the linked table must be a TableDList.
		/// FKGuidFieldD accepts any ITableD.
		/// </summary>
		protected PFKGuidFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this._linkTo = (TableDList)info.GetValue("link_to", typeof(TableDList));
		}

	}

	// ForeignKey interface

	public interface ForeignKey
	{
		ITableD LinkTo {get;}
	}

	[Serializable()]
	public class FKGuidFieldD : UFieldD, ForeignKey
	{
		// ForeignKey implementation:

		private ITableD _linkTo;
		public ITableD LinkTo{ get{ return _linkTo; } }

		/// <summary>
		/// Replaces the table that was given to the constructor.
		/// </summary>
		public void SetLinkTo(ITableD link_to)
		{
			this._linkTo = link_to;
		}

		public FKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description) : 
			base(list, _SourceColumn, SqlDbType.UniqueIdentifier, 16, description )
		{
			_linkTo = link_to;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("link_to", this._linkTo);
		}

		protected FKGuidFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this._linkTo = (ITableD)info.GetValue("link_to", typeof(ITableD));
		}
	}

	// Categoral field class
	[Serializable()]
	public class CFKGuidFieldD : FKGuidFieldD
	{
		public CFKGuidFieldD(TableDList list, string _SourceColumn, ITableD link_to, string description) :
			base(list, _SourceColumn, link_to, description)
		{
			
		}

		protected CFKGuidFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}

	// Configuration Field Class
	[Serializable()]
	public class CFieldD : UFieldD
	{
		public CFieldD(TableDList list, string _SourceColumn, SqlDbType _dbType, int _size) :
			base(list, _SourceColumn, _dbType, _size)
		{}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}

		protected CFieldD(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
	}
}
