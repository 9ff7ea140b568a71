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
		/// Спецификация фильтра для числового поля
		/// </summary>
		[Serializable]
		public class NFISpec : FFilterItemSpec
		{
				/// <summary>
				/// Задает формат маски при вводе значения пользователем на панели
				/// </summary>
				public enum NFISubFormat
				{
						/// <summary>
						/// Формат целого числа (35)
						/// </summary>
						Integer,
						/// <summary>
						/// Формат числа с фиксированной точкой (35.03)
						/// </summary>
						Decimal,
						/// <summary>
						/// Формат денежной суммы (35.03)
						/// </summary>
						Currency,
				}

				/// <summary>
				/// Set only in the constructors; no setter, so the input mask format is fixed per
				/// spec.
				/// </summary>
				private NFISubFormat _SubFormat;
				/// <summary>
				/// Возвращает формат маски при вводе значения пользователем на панели
				/// </summary>
				public NFISubFormat SubFormat
				{
						get { return _SubFormat; }
				}

				/// <summary>
				/// Конструктор числового фильра
				/// </summary>
				/// <param name="home">Ссылка на родительский объект(NamedQueryFilter)</param>
				/// <param name="map">Описывает поле в понятиях класса DataMap</param>
				/// <param name="_Title">Заголовок фильтра</param>
				/// <param name="subformat">Формат маски при вводе значения пользователем на панели</param>
				public NFISpec(FilterItemsSpecs specs, UFieldD map, string _Title, NFISubFormat subformat) : base(specs, map, _Title)
				{
						this._SubFormat = subformat;
				}
				/// <summary>
				/// Производит создание фильтра числового типа, который еще не содержит значений (все пустое)
				/// </summary>
				/// <returns>Возвращает новый словарный элемент</returns>
				public override IFilterItem CreateField()
				{
						return new NumberFieldFilter(this, true);
				}

				/// <summary>
				/// Sets the spec's comparison and first value only; the second interval bound stays
				/// 0 until set by the caller.
				/// </summary>
				public NumberFieldFilter CreateField(CompareNumberVariants compare, decimal val, bool isfilled)
				{
						NumberFieldFilter tt = new NumberFieldFilter(this, isfilled);
						tt.CompareNumberVariant = compare;
						tt.ValueToCompareWith = val;
						return tt;
				}
				public NumberFieldFilter CreateField(CompareNumberVariants compare, decimal val, bool isfilled, string separator)
				{
						// Changes the separator on the shared spec, so every filter built from
						// this spec sees the new value, not just the one returned.
						this.Separator = separator;
						NumberFieldFilter tt = new NumberFieldFilter(this, isfilled);
						tt.CompareNumberVariant = compare;
						tt.ValueToCompareWith = val;
						return tt;
				}
				/// <summary>
				/// Создает панель для числовых фильтров
				/// </summary>
				/// <param name="home">Объект, который был создан классом NamedQueryFilter, к которому принадлежит фильтр, для которого создается данная панель</param>
				/// <returns>Возвращает новый элемент-панель для числовых фильтров, который может быть помещен на форму</returns>
				public override IFieldValueEditor CreateEditor(object home)
				{
						return new GALRIRIX.Filters.Controls.EditNumberValue();
				}

				#region ISerializable Members

				/// <summary>
				/// Сериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры сериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						// Stored as the enum name, so renaming an NFISubFormat member breaks
						// reading saved settings.
						info.AddValue("_SubFormat", _SubFormat.ToString());
				}

				/// <summary>
				/// Десериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected NFISpec(SerializationInfo info, StreamingContext context) : base(info, context)
				{
						// Enum.Parse throws if the saved name no longer exists in the enum.
						this._SubFormat = (NFISubFormat)Enum.Parse(typeof(NFISubFormat), info.GetString("_SubFormat"));
				}
				#endregion

		}

		/// <summary>
		/// Numeric field filter; Value2ToCompareWith matters only for the Interval comparison.
		/// </summary>
		[Serializable]
		public class NumberFieldFilter : FieldFilter
		{
				#region Fields

				protected NFISpec FieldSpec;
				public CompareNumberVariants CompareNumberVariant;
				public decimal ValueToCompareWith;
				public decimal Value2ToCompareWith;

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
				public NumberFieldFilter(NFISpec FieldSpec, bool isfilled)
				{
						this.FieldSpec = FieldSpec;
						this.IsFilled = isfilled;
				}

				/// <summary>
				/// Вычисленное описание для данного фильтра
				/// </summary>
				/// <param name="text">Строка, сформированная для описания</param>
				/// <returns>Истина - есть описание, Ложь - нет описания</returns>
				public override void PrepareDescription(StringBuilder text)
				{
						string s1 = this.ValueToCompareWith.ToString();
						string s2 = this.Value2ToCompareWith.ToString();
						// Both values are passed; the format for the chosen comparison decides
						// whether {1} is used.
						text.AppendFormat(CompareVariant.GetDescription(this.CompareNumberVariant), s1, s2);
				}

				/// <summary>
				/// Дополнительное формирование SQL-строки. Если тип таблицы IHaveParameterPart, то, помимо всего прочего, 
				/// дополняет ParameterPart номером, используемым в качестве идентификатора в параммерах, индексом и т.д.
				/// </summary>
				/// <param name="table"></param>
				/// <param name="text"></param>
				public override void PrepareWhereCondition(int number, StringBuilder text, ITableD table, int table_number)
				{
						// Parameter names are ParamName plus filter number plus suffix 1 or 2,
						// e.g. ParamName "p" and number 3 give p31 and p32. These must match the
						// names added in PrepareParameters.
						text.AppendFormat(CompareVariant.GetWhereCondition(this.CompareNumberVariant), FieldSpec.GetTableName(table_number) + "." + FieldSpec.FieldName, FieldSpec.ParamName + number.ToString() + "1", FieldSpec.ParamName + number.ToString() + "2");
				}

				/// <summary>
				/// Формирует свойства BaseParameterName, Parameters и EvaluatedValuedField.
				/// Собирает требуемые для вычисления параметры.
				/// </summary>
				/// <param name="num">номер требуемого параметра</param>
				/// <returns>Требуемый параметр</returns>
				public override void PrepareParameters(int number, ArrayList parameters)
				{
						parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString() + "1", this.ValueToCompareWith));
						// The second parameter is added only for Interval; the WHERE format for
						// other variants must not reference {2}.
						if (this.CompareNumberVariant == CompareNumberVariants.Interval)
								parameters.Add(new SqlParameter(FieldSpec.ParamName + number.ToString() + "2", this.Value2ToCompareWith));
				}

				/// <summary>
				/// Создает набор параметров
				/// </summary>
				/// <returns></returns>
				public override void PrepareParameters(int number, Hashtable parameters)
				{
						// Hashtable.Add throws on a duplicate key, so each filter in one query
						// needs a distinct number.
						parameters.Add(FieldSpec.ParamName + number.ToString() + "1", this.ValueToCompareWith);
						if (this.CompareNumberVariant == CompareNumberVariants.Interval)
								parameters.Add(FieldSpec.ParamName + number.ToString() + "2", this.Value2ToCompareWith);
				}
				#endregion

				public override object Clone()
				{
						// Shares the same spec instance; only the comparison state is copied.
						NumberFieldFilter t = new NumberFieldFilter(FieldSpec, this.IsFilled);
						t.CompareNumberVariant = this.CompareNumberVariant;
						t.ValueToCompareWith = this.ValueToCompareWith;
						t.Value2ToCompareWith = this.Value2ToCompareWith;
						return t;
				}

				#region ISerializable Members

				/// <summary>
				/// Сериализует типизированный параметр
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
						info.AddValue("CompareNumberVariant", this.CompareNumberVariant);
						info.AddValue("ValueToCompareWith", this.ValueToCompareWith);
						info.AddValue("Value2ToCompareWith", this.Value2ToCompareWith);
				}

				/// <summary>
				/// Десериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected NumberFieldFilter(SerializationInfo info, StreamingContext context) : base(info, context)
				{
						this.FieldSpec = (NFISpec)info.GetValue("FieldSpec", typeof(NFISpec));
						// Read back by name with GetString, so this relies on the enum
						// round-tripping as its name.
						this.CompareNumberVariant = (CompareNumberVariants)Enum.Parse(typeof(CompareNumberVariants), info.GetString("CompareNumberVariant"));
						this.ValueToCompareWith = info.GetDecimal("ValueToCompareWith");
						this.Value2ToCompareWith = info.GetDecimal("Value2ToCompareWith");
				}
				#endregion

		}
}
