namespace GALRIRIX.Common.USettings
{
	using System;

	using Xceed.Grid;

	/// <summary>
	/// Сведения о колонке.
	/// Предсставляет собой обертку для элемента типизированного DataSet-а.
	/// </summary>
	/// <remarks>
	/// @fileInfo.created = "16.02.2005";
	/// @fileInfo.tested = "Нет";
	/// @fileInfo.state = "Release";
	/// </remarks>
	public class ColumnSettings
	{
		/// <summary>
		/// Строка типизированного DataSet-а с информацией о колонке.
		/// </summary>
		internal DSSettings.DColumnSettingsRow _ds;

		/// <summary>
		/// Ключ колонки.
		/// </summary>
		public string Name
		{
			get
			{
				// field is read without a null check, so it must be set; AddColumnSettings sets
				// it.
				return this._ds.field;
			}
		}

		/// <summary>
		/// Ключ грида.
		/// </summary>
		internal string GridKey
		{
			get
			{
				return this._ds.key_grid;
			}
			set
			{							
				this._ds.key_grid = value;
			}
		}

		/// <summary>
		/// Заголовок колонкаи.
		/// </summary>
		public string Title
		{
			get
			{
				// An unset title reads as "", and ToString returns the same value.
				return this._ds.IstitleNull()?"":this._ds.title;
			}
			set
			{
				this._ds.title = value;
			}
		}

		/// <summary>
		/// Видимость колонки.
		/// </summary>
		public bool Visible
		{
			get
			{
				// An unset visibility reads as hidden.
				return this._ds.IsvisibleNull()?false:this._ds.visible;
			}
			set
			{			  
				this._ds.visible = value;
			}
		}

		/// <summary>
		/// Индекс колонки на форме.
		/// 
		/// -1 - масиметьное число.
		/// </summary>
		public int VisibleIndex
		{
			get
			{
				// An unset index reads as -1.
				return this._ds.IsvisibleIndexNull()?-1:this._ds.visibleIndex;
			}
			set
			{			  
				this._ds.visibleIndex = value;
			}
		}

		/// <summary>
		/// Индекс для сортировки.
		/// 
		/// -1 - не сортируется.
		/// </summary>
		public int SortIndex
		{
			get
			{
				return this._ds.IssortIndexNull()?-1:this._ds.sortIndex;
			}
			set
			{			  
				this._ds.sortIndex = value;
			}
		}

		/// <summary>
		/// Способ сортировки.
		/// </summary>
		public SortDirection SortDirection
		{
			get
			{
				// The value is stored as the enum name. An unset value gives
				// default(SortDirection), and a stored string that Enum.Parse cannot read throws.
				return (SortDirection)Enum.Parse(typeof(SortDirection),this._ds.IssortDirectionNull()?default(SortDirection).ToString():this._ds.sortDirection);
			}
			set
			{			  
				this._ds.sortDirection = value.ToString();
			}
		}

		/// <summary>
		/// Индекс для группировки.
		/// 
		/// -1 - не группируется.
		/// </summary>
		public int GroupIndex
		{
			get
			{
				return this._ds.IsgroupIndexNull()?-1:this._ds.groupIndex;
			}
			set
			{			  
				this._ds.groupIndex = value;
			}
		}

		/// <summary>
		/// Параметры форматирования.
		/// </summary>
		public string FormatSpecifer
		{
			get
			{
				return this._ds.IsformatSpeciferNull()?"":this._ds.formatSpecifer;
			}
			set
			{
				this._ds.formatSpecifer = value;
			}
		}

		/// <summary>
		/// Способ выравнивания на форме.
		/// </summary>
		public HorizontalAlignment Aligment
		{
			get
			{
				// Stored and parsed the same way as SortDirection.
				return (HorizontalAlignment)Enum.Parse(typeof(HorizontalAlignment),this._ds.IsaligmentNull()?default(HorizontalAlignment).ToString():this._ds.aligment);
			}
			set
			{			  
				this._ds.aligment = value.ToString();
			}
		}

		/// <summary>
		/// Возможность редактировать значения.
		/// </summary>
		public bool ReadOnly
		{
			get
			{
				// An unset value reads as read-only, so columns are not editable by default.
				return this._ds.IscreadonlyNull()?true:this._ds.creadonly;
			}
			set
			{			  
				this._ds.creadonly = value;
			}
		}

		/// <summary>
		/// Ширина колонки.
		/// </summary>
		public int Width
		{
			get
			{
				return this._ds.IswidthNull()?0:this._ds.width;
			}
			set
			{			  
				this._ds.width = value;
			}
		}

		/// <summary>
		/// Минимально допустимая ширина колонки.
		/// </summary>
		public int MinWidth
		{
			get
			{
				return this._ds.IsminwidthNull()?0:this._ds.minwidth;
			}
			set
			{			  
				this._ds.minwidth = value;
			}
		}
   
		/// <summary>
		/// Конструктор класса.
		/// </summary>
		/// <param name="row">Строка типизированного DataSet-а с информацией о колонке.</param>
		internal ColumnSettings(DSSettings.DColumnSettingsRow row)
		{
			this._ds = row;		
		}
		
		/// <summary>
		/// Заполнить информацию о колонке данными другого объекта.
		/// </summary>
		/// <param name="colsettings">Объект, носитель информации о параметрах колонки.</param>
		public void FillFromColumnSettings(ColumnSettings colsettings)
		{			
			// Values are copied through the getters, so unset source values are written as their
			// fallbacks, for example Title "", SortIndex -1, ReadOnly true and Width 0. Name and
			// GridKey are not copied.
			Title = colsettings.Title;
			Visible = colsettings.Visible;
			VisibleIndex = colsettings.VisibleIndex;
			SortIndex = colsettings.SortIndex;
			SortDirection = colsettings.SortDirection;
			GroupIndex = colsettings.GroupIndex;
			FormatSpecifer = colsettings.FormatSpecifer;
			Aligment = colsettings.Aligment;
			ReadOnly = colsettings.ReadOnly;
			Width = colsettings.Width;
			MinWidth = colsettings.MinWidth;
		}

		/// <summary>
		/// Строковое представление объекта.
		/// </summary>
		public override string ToString()
		{
			return this.Title;
		}

		/// <summary>
		/// Удалить информацию о колонке.
		/// </summary>
		internal void Remove()
		{
			// Removing from the Rows collection drops the row outright instead of leaving a
			// Deleted row behind.
			this._ds.Table.Rows.Remove(this._ds);
		}

		#region Static Methods
		/// <summary>
		/// Добавить информацию о колонке.
		/// </summary>
		/// <param name="ds">DataSet с информацией о колонках.</param>
		/// <param name="name">Ключ колонки.</param>
		/// <param name="grid_key">Ключ грида.</param>
		/// <returns>Информация о колонке.</returns>
		internal static ColumnSettings AddColumnSettings(DSSettings ds,string name,string grid_key)
		{
			DSSettings.DColumnSettingsRow row = ds.DColumnSettings.NewDColumnSettingsRow();
			// Both keys are set before the row is added, because Name and GridKey are read without
			// null checks.
			row.field=name;
			row.key_grid=grid_key;						
			
			// Nothing here checks for an existing row with the same name and grid key.
			ds.DColumnSettings.AddDColumnSettingsRow(row);

			return new ColumnSettings(row);
		}
		#endregion
	}
}
