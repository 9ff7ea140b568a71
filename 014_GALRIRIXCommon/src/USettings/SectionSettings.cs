namespace GALRIRIX.Common.USettings
{
	using System.Collections;
	using System.Data;
	using System.Linq;
	using System.Windows.Forms;

	/// <summary>
	/// Настройки раздела (грида) пользователя: выбранный набор настроек грида и фильтр.
	/// Обертка строки хранилища UserSettings: изменения попадают в файл при UserSettings.Save.
	/// </summary>
	public class SectionSettings
	{
		private readonly UserSettings _owner;
		private readonly DataRow _row;

		internal SectionSettings(UserSettings owner, DataRow row)
		{
			_owner = owner;
			_row = row;
		}

		public string GridName { get { return (string)_row["grid"]; } }
		public string User { get { return (string)_row["user"]; } }

		/// <summary>
		/// Копия выбранного набора настроек грида; null, если он не выбран или его нет.
		/// Присваивание кладет набор в хранилище.
		/// </summary>
		public GridSettings Grid
		{
			get { return _row.IsNull("key_grid") ? null : _owner.GetGridSettings((string)_row["key_grid"]); }
			set
			{
				if (value != null) _owner.SafeAddGridSettings(value);
				_row["key_grid"] = value == null ? (object)System.DBNull.Value : value.Key;
			}
		}

		/// <summary>
		/// Фильтр раздела; null, если его нет.
		/// </summary>
		public FilterSettings Filter
		{
			get { return _row.IsNull("key_filter") ? null : _owner.FindFilterSettings((string)_row["key_filter"]); }
			set { _row["key_filter"] = value == null ? (object)System.DBNull.Value : value.Key; }
		}
	}

	/// <summary>
	/// Именованный фильтр раздела с параметрами его полей.
	/// </summary>
	public class FilterSettings
	{
		private readonly DSSettings _ds;
		private readonly DataRow _row;

		internal FilterSettings(DSSettings ds, DataRow row)
		{
			_ds = ds;
			_row = row;
		}

		public string Key { get { return (string)_row["key_filter"]; } }
		public string Name { get { return (string)_row["name"]; } }

		/// <summary>
		/// Параметры фильтра; Clear удаляет их из хранилища.
		/// </summary>
		public IList FilterParams
		{
			get
			{
				FilterParamList res = new FilterParamList(this);
				foreach (DataRow row in Rows())
					res.Add(new FilterParamSettings(row));
				return res;
			}
		}

		public FilterParamSettings GetFilterParamSettings(string id)
		{
			DataRow row = Rows().FirstOrDefault(r => (string)r["id"] == id);
			return row == null ? null : new FilterParamSettings(row);
		}

		public FilterParamSettings AddFilterParamSettings(string id)
		{
			return new FilterParamSettings(_ds.DFilterParamSettings.Rows.Add(Key, id));
		}

		internal void ClearParams()
		{
			foreach (DataRow row in Rows().ToArray())
				_ds.DFilterParamSettings.Rows.Remove(row);
		}

		private System.Collections.Generic.IEnumerable<DataRow> Rows()
		{
			return _ds.DFilterParamSettings.Rows.Cast<DataRow>().Where(r => (string)r["key_filter"] == Key);
		}

		private class FilterParamList : ArrayList
		{
			private readonly FilterSettings _filter;

			public FilterParamList(FilterSettings filter)
			{
				_filter = filter;
			}

			public override void Clear()
			{
				base.Clear();
				_filter.ClearParams();
			}
		}
	}

	/// <summary>
	/// Параметр поля фильтра: вариант сравнения и значения (строками).
	/// </summary>
	public class FilterParamSettings
	{
		private readonly DataRow _row;

		internal FilterParamSettings(DataRow row)
		{
			_row = row;
		}

		public string Id { get { return (string)_row["id"]; } }

		public int CompareVariant
		{
			get { return _row.IsNull("compareVariant") ? 0 : (int)_row["compareVariant"]; }
			set { _row["compareVariant"] = value; }
		}

		public string ValueToCompare
		{
			get { return _row.IsNull("value") ? "" : (string)_row["value"]; }
			set { _row["value"] = value; }
		}

		public string Value2ToCompare
		{
			get { return _row.IsNull("value2") ? "" : (string)_row["value2"]; }
			set { _row["value2"] = value; }
		}
	}

	/// <summary>
	/// Размер, положение и состояние окна формы.
	/// </summary>
	public class FormSettings
	{
		private readonly DataRow _row;

		internal FormSettings(DataRow row)
		{
			_row = row;
		}

		public int Height { get { return Get("height"); } set { _row["height"] = value; } }
		public int Width { get { return Get("width"); } set { _row["width"] = value; } }
		public int XPos { get { return Get("xpos"); } set { _row["xpos"] = value; } }
		public int YPos { get { return Get("ypos"); } set { _row["ypos"] = value; } }

		public FormWindowState WindowState
		{
			get { return _row.IsNull("windowState") ? FormWindowState.Normal : (FormWindowState)System.Enum.Parse(typeof(FormWindowState), (string)_row["windowState"]); }
			set { _row["windowState"] = value.ToString(); }
		}

		private int Get(string column)
		{
			return _row.IsNull(column) ? 0 : (int)_row[column];
		}
	}
}
