using System;
using System.Collections;
using System.Data.SqlClient;
using System.Runtime.Serialization;
using System.Text;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Filters.Common;
using GALRIRIX.Filters.Controls;

namespace GALRIRIX.Filters.Interface
{
		/// <summary>
		/// Спецификация фильтра для строкового поля
		/// </summary>
		[Serializable]
		public class SFISpec : FFilterItemSpec
		{
				/// <summary>
				/// Конструктор строкового фильра
				/// </summary>
				/// <param name="home">Ссылка на родительский объект(NamedQueryFilter)</param>
				/// <param name="map">Описывает поле в понятиях класса DataMap</param>
				/// <param name="_Title">Заголовок фильтра</param>
				public SFISpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs, map, _Title)
				{
				}
				/// <summary>
				/// Overload that also sets the spec's Separator.
				/// </summary>
				public SFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
						: base(specs, map, _Title)
				{
						this.Separator = separator;
				}
				/// <summary>
				/// Производит создание фильтра строкового типа, который еще не содержит значений (все пустое)
				/// </summary>
				/// <returns>Возвращает новый словарный элемент</returns>
				public override IFilterItem CreateField()
				{
						return new StringFieldFilter(this, true);
				}

				/// <summary>
				/// Создает панель для строковых фильтров
				/// </summary>
				/// <param name="home">Объект, который был создан классом NamedDataFilter, к которому принадлежит фильтр, для которого создается данная панель</param>
				/// <returns>Возвращает новый элемент-панель для строковых фильтров, который может быть помещен на форму</returns>
				public override IFieldValueEditor CreateEditor(object home)
				{
						return new EditStringValue();
				}
				/// <summary>
				/// Создание фильтра с определенными параметрами
				/// </summary>
				/// <param name="compareMode">Вид сравнения</param>
				/// <param name="valueToCompareWith">Текст, с которым должно быть проведено сравнение</param>
				/// <param name="isfilled">Статус - доступен ли фильтр для выборки</param>
				/// <returns>Возвращает новый фильтр для данного поля, с установленными параметрами</returns>
				public StringFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled)
				{
						StringFieldFilter st = new StringFieldFilter(this, isfilled);
						st.CompareStringVariant = compareMode;
						st.ValueToCompareWith = valueToCompareWith;
						return st;
				}
				public StringFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled, string separator)
				{
						// Changes the separator on the shared spec, affecting every filter created
						// from it.
						this.Separator = separator;
						StringFieldFilter st = new StringFieldFilter(this, isfilled);
						st.CompareStringVariant = compareMode;
						st.ValueToCompareWith = valueToCompareWith;
						return st;
				}

				#region ISerializable Members

				/// <summary>
				/// Десериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected SFISpec(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
				}


				#endregion
		}


		[Serializable]
		public class SOrFISpec : FFilterItemSpec
		{
				/// <summary>
				/// Passed to the editor to show or hide the "ends with" comparison choice; shown by
				/// default.
				/// </summary>
				private bool _VisibleCompareVariantEndWith = true;

				#region Parameters

				public bool VisibleCompareVariantEndWith
				{
						get { return _VisibleCompareVariantEndWith; }
						set { _VisibleCompareVariantEndWith = value; }
				}

				#endregion

				public SOrFISpec(FilterItemsSpecs specs, UFieldD map, string _Title) : base(specs, map, _Title)
				{ }
				public SOrFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, string separator)
						: base(specs, map, _Title)
				{
						this.Separator = separator;
				}
				/// <summary>
				/// Производит создание фильтра строкового типа, который еще не содержит значений (все пустое)
				/// </summary>
				/// <returns>Возвращает новый словарный элемент</returns>
				public override IFilterItem CreateField()
				{
						return new StringOrFieldFilter(this, true);
				}

				/// <summary>
				/// Создает панель для строковых фильтров
				/// </summary>
				/// <param name="home">Объект, который был создан классом NamedDataFilter, к которому принадлежит фильтр, для которого создается данная панель</param>
				/// <returns>Возвращает новый элемент-панель для строковых фильтров, который может быть помещен на форму</returns>
				public override IFieldValueEditor CreateEditor(object home)
				{
						return new EditStringValue(this.VisibleCompareVariantEndWith);
				}
				/// <summary>
				/// Создание фильтра с определенными параметрами
				/// </summary>
				/// <param name="compareMode">Вид сравнения</param>
				/// <param name="valueToCompareWith">Текст, с которым должно быть проведено сравнение</param>
				/// <param name="isfilled">Статус - доступен ли фильтр для выборки</param>
				/// <returns>Возвращает новый фильтр для данного поля, с установленными параметрами</returns>
				public StringOrFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled)
				{
						StringOrFieldFilter st = new StringOrFieldFilter(this, isfilled);
						st.CompareStringVariant = compareMode;
						st.ValueToCompareWith = valueToCompareWith;
						return st;
				}
				public StringOrFieldFilter CreateField(CompareStringVariants compareMode, string valueToCompareWith, bool isfilled, string separator)
				{
						this.Separator = separator;
						StringOrFieldFilter st = new StringOrFieldFilter(this, isfilled);
						st.CompareStringVariant = compareMode;
						st.ValueToCompareWith = valueToCompareWith;
						return st;
				}

				#region ISerializable Members

				/// <summary>
				/// Десериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected SOrFISpec(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
				}

				#endregion
		}

		/// <summary>
		/// Фильтр для строковых параметров
		/// </summary>
		[Serializable]
		public class StringFieldFilter : FieldFilter, IStringFilter
		{
				#region Fields

				/// <summary>
				/// The default comparison is StartWith; the value starts empty rather than null.
				/// </summary>
				protected SFISpec FieldSpec;
				protected CompareStringVariants _CompareStringVariant = CompareStringVariants.StartWith;
				public CompareStringVariants CompareStringVariant
				{
						get
						{
								return _CompareStringVariant;
						}
						set
						{
								this._CompareStringVariant = value;
						}
				}

				protected string _ValueToCompareWith = "";
				public string ValueToCompareWith
				{
						get
						{
								return _ValueToCompareWith;
						}
						set
						{
								this._ValueToCompareWith = value;
						}
				}


				#endregion

				#region Parameters

				public override FilterItemSpec Specification
				{
						get { return FieldSpec; }
				}

				#endregion

				#region Base methods
				/// <summary>
				/// Конструктор, устанавливающий все нужное для вычисления.
				/// </summary>
				/// <param name="fieldname">Имя таблицы.поле</param>
				/// <param name="compareVariant">Вариант сравнения</param>
				/// <param name="valueToCompareWith">Значение, сравнения с которым нужно проводить</param>
				/// <param name="filledstatus">Статус поля - используется ли его значение для фильтрации</param>
				public StringFieldFilter(SFISpec FieldSpec, bool isfilled)
				{
						this.FieldSpec = FieldSpec;
						this.IsFilled = isfilled;
				}
				/// <summary>
				/// Вычисленное значение данного фильтра
				/// </summary>
				/// <param name="valuetype">Тип данных, имеющих значение</param>
				/// <param name="text"></param>
				/// <returns>Истина - есть описание, Ложь - нет описания</returns>
				public override void PrepareDescription(StringBuilder text)
				{
						text.AppendFormat(CompareVariant.GetDescription(this.CompareStringVariant), this.ValueToCompareWith);
				}

				/// <summary>
				/// Дополнительное формирование SQL-строки. Если тип таблицы IHaveParameterPart, то, помимо всего прочего, 
				/// дополняет ParameterPart номером, используемым в качестве идентификатора в параммерах, индексом и т.д.
				/// </summary>
				/// <param name="table"></param>
				/// <param name="text"></param>
				public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
				{
						// Placeholders: {0} is table.field, {1} the parameter name; the name must
						// match PrepareParameters.
						text.AppendFormat(CompareVariant.GetWhereCondition(this.CompareStringVariant),
								FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName,
								FieldSpec.ParamName + number.ToString());

				}

				/// <summary>
				/// Формирует свойства BaseParameterName, Parameters и EvaluatedValuedField.
				/// Собирает требуемые для вычисления параметры.
				/// </summary>
				/// <param name="num">номер требуемого параметра</param>
				/// <returns>Требуемый параметр</returns>
				public override void PrepareParameters(int number, ArrayList parameters)
				{
						// The comparison's format wraps the user text before binding, so pattern
						// characters come from the format, while the text itself goes in as a
						// parameter value.
						string val = CompareVariant.GetFormatParameterValue(this.CompareStringVariant);
						string t = String.Format(val, this.ValueToCompareWith);
						parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString(), t));
				}

				/// <summary>
				/// Создает набор параметров
				/// </summary>
				/// <returns></returns>
				public override void PrepareParameters(int number, Hashtable parameters)
				{
						string val = CompareVariant.GetFormatParameterValue(this.CompareStringVariant);
						string t = String.Format(val, this.ValueToCompareWith);

						parameters.Add(FieldSpec.ParamName + number.ToString(), t);
				}
				#endregion

				#region ICloneable Members

				/// <summary>
				/// Выполняет собственно клонирование объекта
				/// </summary>
				/// <returns></returns>
				public override object Clone()
				{
						StringFieldFilter t = new StringFieldFilter(FieldSpec, this.IsFilled);
						t.CompareStringVariant = this.CompareStringVariant;
						t.ValueToCompareWith = this.ValueToCompareWith;
						return t;
				}

				#endregion

				#region ISerializable Members

				/// <summary>
				/// Сериализует электрон
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры сериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						info.AddValue("FieldSpec", this.FieldSpec);
						info.AddValue("_CompareStringVariant", this._CompareStringVariant);
						info.AddValue("_ValueToCompareWith", this._ValueToCompareWith);
				}

				/// <summary>
				/// Десериализует электрон
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected StringFieldFilter(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
						this.FieldSpec = (SFISpec)info.GetValue("FieldSpec", typeof(SFISpec));
						this._CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
						this._ValueToCompareWith = info.GetString("_ValueToCompareWith");
				}
				#endregion
		}


		/// <summary>
		/// Фильтр для строковых параметров
		/// </summary>
		[Serializable]
		public class StringOrFieldFilter : FieldFilter, IStringFilter
		{
				#region Fields

				protected SOrFISpec FieldSpec;
				/// <summary>
				/// Unlike StringFieldFilter, there is no initializer here, so the default is the
				/// enum's zero member.
				/// </summary>
				protected CompareStringVariants _CompareStringVariant;
				public CompareStringVariants CompareStringVariant
				{
						get
						{
								return _CompareStringVariant;
						}
						set
						{
								this._CompareStringVariant = value;
						}
				}

				protected string _ValueToCompareWith = "";
				public string ValueToCompareWith
				{
						get
						{
								return _ValueToCompareWith;
						}
						set
						{
								this._ValueToCompareWith = value;
						}
				}


				#endregion

				#region Parameters

				public override FilterItemSpec Specification
				{
						get { return FieldSpec; }
				}
				#endregion

				#region Base methods
				/// <summary>
				/// Конструктор, устанавливающий все нужное для вычисления.
				/// </summary>
				/// <param name="fieldname">Имя таблицы.поле</param>
				/// <param name="compareVariant">Вариант сравнения</param>
				/// <param name="valueToCompareWith">Значение, сравнения с которым нужно проводить</param>
				/// <param name="filledstatus">Статус поля - используется ли его значение для фильтрации</param>
				public StringOrFieldFilter(SOrFISpec FieldSpec, bool isfilled)
				{
						this.FieldSpec = FieldSpec;
						this.IsFilled = isfilled;
				}

				/// <summary>
				/// Вычисленное значение данного фильтра
				/// </summary>
				/// <param name="valuetype">Тип данных, имеющих значение</param>
				/// <param name="text"></param>
				/// <returns>Истина - есть описание, Ложь - нет описания</returns>
				public override void PrepareDescription(StringBuilder text)
				{
						text.AppendFormat(CompareVariant.GetDescription(this.CompareStringVariant), this.ValueToCompareWith);
				}

				/// <summary>
				/// Дополнительное формирование SQL-строки. Если тип таблицы IHaveParameterPart, то, помимо всего прочего, 
				/// дополняет ParameterPart номером, используемым в качестве идентификатора в параммерах, индексом и т.д.
				/// </summary>
				/// <param name="table"></param>
				/// <param name="text"></param>
				public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
				{
						text.Append("(");
						// FieldName may list several columns separated by '%'; each becomes its
						// own condition and they are ORed, e.g. "A%B" gives ((t.A ...) OR (t.B
						// ...)).
						string[] parts = FieldSpec.FieldName.Split('%');
						foreach (string part in parts)
						{
								text.Append("(");
								text.AppendFormat(CompareVariant.GetWhereCondition(this.CompareStringVariant),
										FieldSpec.GetTableName(table_number) + "." + part,
										FieldSpec.ParamName + number.ToString());
								text.Append(") OR ");
						}
						// Removes the trailing " OR " (4 characters); Split always returns at
						// least one part, so at least one is present.
						text.Remove(text.Length - 4, 4);
						text.Append(")");
				}

				/// <summary>
				/// Формирует свойства BaseParameterName, Parameters и EvaluatedValuedField.
				/// Собирает требуемые для вычисления параметры.
				/// </summary>
				/// <param name="num">номер требуемого параметра</param>
				/// <returns>Требуемый параметр</returns>
				public override void PrepareParameters(int number, ArrayList parameters)
				{
						string val = CompareVariant.GetFormatParameterValue(this.CompareStringVariant);
						string t = String.Format(val, this.ValueToCompareWith);
						parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString(), t));
				}

				/// <summary>
				/// Создает набор параметров
				/// </summary>
				/// <returns></returns>
				public override void PrepareParameters(int number, Hashtable parameters)
				{
						string val = CompareVariant.GetFormatParameterValue(this.CompareStringVariant);
						string t = String.Format(val, this.ValueToCompareWith);

						parameters.Add(FieldSpec.ParamName + number.ToString(), t);
				}
				#endregion

				#region ICloneable Members

				/// <summary>
				/// Выполняет собственно клонирование объекта
				/// </summary>
				/// <returns></returns>
				public override object Clone()
				{
						StringOrFieldFilter t = new StringOrFieldFilter(FieldSpec, this.IsFilled);
						t.CompareStringVariant = this.CompareStringVariant;
						t.ValueToCompareWith = this.ValueToCompareWith;
						return t;
				}

				#endregion

				#region ISerializable Members

				/// <summary>
				/// Сериализует электрон
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры сериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						info.AddValue("FieldSpec", this.FieldSpec);
						info.AddValue("_CompareStringVariant", this._CompareStringVariant);
						info.AddValue("_ValueToCompareWith", this._ValueToCompareWith);
				}

				/// <summary>
				/// Десериализует электрон
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected StringOrFieldFilter(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
						this.FieldSpec = (SOrFISpec)info.GetValue("FieldSpec", typeof(SOrFISpec));
						this._CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
						this._ValueToCompareWith = info.GetString("_ValueToCompareWith");
				}
				#endregion
		}
}
