/*
 * Lets one typed value filter several string fields at once. SFISpecCombination keeps a list of
 * child field specs under one title and always offers a plain string editor. FilterItemCombination
 * holds the single compare variant and value, and on each request builds throwaway child filters
 * from the specs through get_field(fs), copying that state into them. The WHERE text comes from
 * the one child whose table matches the table being queried, while parameters are gathered from
 * every child.
 */
using System;
using System.Text;
using System.Runtime.Serialization;
using System.Collections;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Filters.Controls;
using GALRIRIX.Filters.Common;

namespace GALRIRIX.Filters.Interface
{
		[Serializable]
		public class SFISpecCombination : FilterItemSpec
		{
				/// <summary>
				/// Order matters: the WHERE lookup takes the first spec whose table matches, and
				/// parameters are added in this order.
				/// </summary>
				public FFilterItemSpec[] spec_list;
				private string _Title;
				public override string Title
				{
						get { return _Title; }
				}
				/// <summary>
				/// A single string editor serves the whole combination, since one value is passed
				/// on to every child filter.
				/// </summary>
				public override IFieldValueEditor CreateEditor(object home)
				{
						return new GALRIRIX.Filters.Controls.EditStringValue();
				}
				/// <summary>
				/// Adds no tables of its own.
				/// </summary>
				public override void GetMandatoryTables(Hashtable TableNames)
				{
				}
				public SFISpecCombination(FilterItemsSpecs specs, string _Title, FFilterItemSpec[] spec)
						: base(specs)
				{
						this.spec_list = spec;
						this._Title = _Title;
				}
				/// <summary>
				/// Shortcut for the common two-field case, giving a list of exactly two specs.
				/// </summary>
				public SFISpecCombination(FilterItemsSpecs specs, string _Title, FFilterItemSpec s1, FFilterItemSpec s2)
						: base(specs)
				{
						this.spec_list = new FFilterItemSpec[] { s1, s2 };
						this._Title = _Title;
				}
				public override IFilterItem CreateField()
				{
						return new FilterItemCombination(this);
				}

				#region ISerializable Members

				/// <summary>
				/// The keys "_Title" and "_spec_list" must match the ones read back by the
				/// deserializing constructor below.
				/// </summary>
				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						info.AddValue("_Title", this._Title);
						info.AddValue("_spec_list", this.spec_list);
				}

				protected SFISpecCombination(SerializationInfo info, StreamingContext context)
						: base(info, context)
				{
						this._Title = info.GetString("_Title");
						this.spec_list = (FFilterItemSpec[])info.GetValue("_spec_list", typeof(FFilterItemSpec[]));
				}
				#endregion

		}

		[Serializable]
		public class FilterItemCombination : CustomFilterItem, IStringFilter
		{
				private SFISpecCombination FieldSpec;
				#region Parameters
				public override FilterItemSpec Specification
				{
						get { return FieldSpec; }
				}
				/// <summary>
				/// A new combination starts as "starts with" against an empty string until the
				/// editor or caller sets a value.
				/// </summary>
				private CompareStringVariants _CompareStringVariant = CompareStringVariants.StartWith;
				public CompareStringVariants CompareStringVariant
				{
						get
						{
								return this._CompareStringVariant;
						}
						set
						{
								this._CompareStringVariant = value;
						}
				}

				private string _ValueToCompareWith = "";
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
				public FilterItemCombination(SFISpecCombination FieldSpec)
				{
						this.FieldSpec = FieldSpec;
				}
				#region Base methods
				/// <summary>
				/// Вычисленное описание для данного фильтра
				/// </summary>
				/// <param name="text">Строка, сформированная для описания</param>
				/// <returns>Истина - есть описание, Ложь - нет описания</returns>
				public override void PrepareDescription(StringBuilder text)
				{
						text.AppendFormat(CompareVariant.GetDescription(this.CompareStringVariant), this.ValueToCompareWith);
				}
				/// <summary>
				/// Builds a new child on every call, so children keep no state between calls. Each
				/// spec's CreateField must return an object that is both IStringFilter and
				/// CustomFilterItem, or the casts throw InvalidCastException.
				/// </summary>
				private IFilterItem get_field(FFilterItemSpec fs)
				{
						IStringFilter field = (IStringFilter)fs.CreateField();
						field.CompareStringVariant = this.CompareStringVariant;
						field.ValueToCompareWith = this.ValueToCompareWith;
						CustomFilterItem custom_field = (CustomFilterItem)field;
						// IsFilled is copied through the CustomFilterItem cast so the child
						// matches the combination's filled state.
						custom_field.IsFilled = this.IsFilled;
						return (IFilterItem)field;
				}
				/// <summary>
				/// Matches on the logical table name (LName) and returns the first hit, or null
				/// when no spec belongs to the table.
				/// </summary>
				private IFilterItem get_field(ITableD table)
				{
						foreach (FFilterItemSpec fs in FieldSpec.spec_list)
						{
								if (fs.map.Table.LName == table.LName)
								{
										return get_field(fs);
								}
						}
						return null;
				}
				private IFilterItem get_field()
				{
						return get_field(FieldSpec.spec_list[0]);
				}
				/// <summary>
				/// Дополнительное формирование SQL-строки. Если тип таблицы IHaveParameterPart, то, помимо всего прочего, 
				/// дополняет ParameterPart номером, используемым в качестве идентификатора в параммерах, индексом и т.д.
				/// </summary>
				/// <param name="table"></param>
				/// <param name="text"></param>
				public override void PrepareWhereCondition(int parameter_number, StringBuilder text, ITableD table, int table_number)
				{
						// Only the child for the current table writes WHERE text, using the
						// caller's parameter number.
						IFilterItem field = get_field(table);
						field.PrepareWhereCondition(parameter_number, text, table, table_number);
				}

				/// <summary>
				/// Формирует свойства BaseParameterName, Parameters и EvaluatedValuedField.
				/// Собирает требуемые для вычисления параметры.
				/// </summary>
				/// <param name="num">номер требуемого параметра</param>
				/// <returns>Требуемый параметр</returns>
				public override void PrepareParameters(int number, ArrayList parameters)
				{
						// Every child adds its parameters under the same number. For example, with
						// children whose ParamName is "p" and "q" and number 3, string children
						// add "p3" and "q3".
						foreach (FFilterItemSpec fs in FieldSpec.spec_list)
						{
								IFilterItem field = get_field(fs);
								field.PrepareParameters(number, parameters);
						}
				}
				/// <summary>
				/// Создает набор параметров
				/// </summary>
				/// <returns></returns>
				public override void PrepareParameters(int number, Hashtable parameters)
				{
						foreach (FFilterItemSpec fs in FieldSpec.spec_list)
						{
								IFilterItem field = get_field(fs);
								field.PrepareParameters(number, parameters);
						}
				}
				#endregion

				#region IFilterItem Members


				public override string Title
				{
						get { return FieldSpec.Title; }
						// Assignments are ignored; the title always comes from the spec.
						set { }
				}

				public override void GetMandatoryTables(Hashtable TableNames)
				{
				}

				public override string id
				{
						// The id is the spec title, so two combinations with the same title share
						// an id.
						get { return Specification.Title; }
				}

				#endregion

				#region ICloneable Members

				public override object Clone()
				{
						// The clone shares the same spec object and copies only the filled flag,
						// variant and value.
						FilterItemCombination c = new FilterItemCombination(FieldSpec);
						c.IsFilled = this.IsFilled;
						c.CompareStringVariant = this.CompareStringVariant;
						c.ValueToCompareWith = this.ValueToCompareWith;
						return c;
				}

				#endregion


				#region ISerializable Members

				public override void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						base.GetObjectData(info, context);
						info.AddValue("FieldSpec", this.FieldSpec);
						info.AddValue("_CompareStringVariant", this._CompareStringVariant);
						info.AddValue("_ValueToCompareWith", this._ValueToCompareWith);
				}

				protected FilterItemCombination(SerializationInfo info, StreamingContext context) : base(info, context)
				{
						this.FieldSpec = (SFISpecCombination)info.GetValue("FieldSpec", typeof(SFISpecCombination));
						// The variant is read back as its name and turned into the enum with
						// Enum.Parse.
						this._CompareStringVariant = (CompareStringVariants)Enum.Parse(typeof(CompareStringVariants), info.GetString("_CompareStringVariant"));
						this._ValueToCompareWith = info.GetString("_ValueToCompareWith");
				}
				#endregion
		}
}
