using System;
using System.Collections;
using System.Reflection;
using System.Runtime.Serialization;

namespace GALRIRIX.Filters.Interface
{
		/// <summary>
		/// Сведения о свойстве, которое нужно вывести на панель добавления/модификации значения ручного фильтра, а также о свойстве, которое будет заполнено.
		/// </summary>
		/// <remarks>
		/// Применяется в том случае, если заполнения поля должно быть осуществлено через выбор объекта из некоторого хранилища.
		/// В Specs был добавлен параметр list, который есть свойство, возвращающего список объектов хранилища, а точнее коллекцию типа IList.
		/// В Specs так же можно был бы добавить параметр ShowedField, указывающий на свойство, которое нужно вывести, но делать этого не стали. Поэтому ShowedField можно задавать лишь через
		/// конструктор класса LookupSpec.
		/// ShowedField так же может состоять из нескольких имен свойств, разделенных точками (например: "PropName.Subprop"). В таком случае в вывод будет попадать результат вычисления подобного выражения.
		/// ValuedField то же состоит из имени свойства и его можно модифицировать через свойство Specs.valuedfieldname, которое готово к отображению.
		/// </remarks>
		[Serializable]
		public class ListLookupSpec : ILookupSpec, ISerializable
		{
				/// <summary>
				/// Names of properties read by reflection on the storage object; kept as names so
				/// the spec can be serialized without holding live objects.
				/// </summary>
				protected string ListName;
				protected string FieldToShowInList;
				/// <summary>
				/// Property path for the selected value, one name per step; the single-name
				/// constructor stores a one-element path.
				/// </summary>
				protected string[] FieldToSelect;
				/// <summary>
				/// 
				/// </summary>
				/// <param name="ListName">Имя свойства, которое возвращает список</param>
				/// <param name="FieldToShowInList">Имя поля, которое нужно выводит на панель</param>
				/// <param name="FieldToSelect">Имя поля, которое будет получено при успешном закрытии экрана вывода списка</param>
				public ListLookupSpec(string ListName, string FieldToShowInList, string FieldToSelect)
				{
						this.ListName = ListName;
						this.FieldToShowInList = FieldToShowInList;
						// A single name is wrapped in an array so GetMemberToSelect walks it like
						// a one-step path.
						this.FieldToSelect = new string[] { FieldToSelect };
				}
				/// <summary>
				/// 
				/// </summary>
				/// <param name="ListName">Имя свойства, которое возвращает список</param>
				/// <param name="FieldToShowInList">Имя поля, которое нужно выводит на панель</param>
				/// <param name="FieldToSelect">Имя поля, которое будет получено при успешном закрытии экрана вывода списка</param>
				public ListLookupSpec(string ListName, string FieldToShowInList, string[] FieldToSelect)
				{
						this.ListName = ListName;
						this.FieldToShowInList = FieldToShowInList;
						this.FieldToSelect = FieldToSelect;
				}
				/// <summary>
				/// Возвращает объект, который должен быть выведен на панель
				/// </summary>
				/// <param name="o">Объект-хранилище: как правило кусок схемы данных</param>
				/// <remarks>
				/// Срабатывает в случае успешного вывода экрана очереди. Притом считается, что была выбрана одна запись
				/// </remarks>
				/// <returns></returns>
				public object GetMemberToShowInList(object o)
				{
						// Throws NullReferenceException when o is null; a missing property yields
						// null instead of an error.
						Type t = o.GetType();
						PropertyInfo p = t.GetProperty(FieldToShowInList);
						if (p != null)
								return p.GetValue(o, null);
						return null;
				}
				/// <summary>
				/// Возвращает объект-значение, которое будет использовано при фильтрации
				/// </summary>
				/// <param name="o">Объект-хранилище: как правило кусок схемы данных</param>
				/// <remarks>
				/// Срабатывает в случае успешного вывода экрана очереди. Притом считается, что была выбрана одна запись
				/// </remarks>
				/// <returns></returns>
				public object GetMemberToSelect(object o)
				{
						object t = o;
						// Walks the path step by step, e.g. {"Client","Id"} reads o.Client and
						// then its Id. A step whose property is not found is skipped and the
						// current object is kept, so a bad name returns the partial result rather
						// than failing.
						foreach (string FieldToSelectStringPart in FieldToSelect)
						{
								// If a step returns null, the next GetType call throws.
								Type t1 = t.GetType();
								PropertyInfo p = t1.GetProperty(FieldToSelectStringPart);
								if (p != null)
										t = p.GetValue(t, null);
						}
						return t;
				}
				/// <summary>
				/// Возвращает очередь, которую можно выводить на панель
				/// </summary>
				/// <param name="home">Объект-хранилище: как правило кусок схемы данных</param>
				/// <returns></returns>
				public IList PrepareListForCombo(object home)
				{
						Type t = home.GetType();
						// The property must be declared with return type exactly IList; otherwise
						// p is null and the next line throws.
						PropertyInfo p = t.GetProperty(ListName, typeof(IList));
						return (IList)p.GetValue(home, null);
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
				public void GetObjectData(SerializationInfo info, StreamingContext context)
				{
						// These key names must match the deserialization constructor below.
						info.AddValue("ListName", ListName);
						info.AddValue("FieldToShowInList", FieldToShowInList);
						info.AddValue("FieldToSelect", FieldToSelect);
				}

				/// <summary>
				/// Десериализует типизированный параметр
				/// </summary>
				/// <param name="info">Словарь</param>
				/// <param name="context">параметры десериализации</param>
				/// <remarks>
				/// Необходимо в том случае, если фильтр обязан уметь сериализовываться, например настройки отчетов передаются по сети
				/// </remarks>
				protected ListLookupSpec(SerializationInfo info, StreamingContext context)
				{
						ListName = info.GetString("ListName");
						FieldToShowInList = info.GetString("FieldToShowInList");
						FieldToSelect = (string[])info.GetValue("FieldToSelect", typeof(string[]));
				}
				#endregion
		}

}
