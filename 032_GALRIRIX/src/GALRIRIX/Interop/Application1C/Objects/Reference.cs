using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	using Interfaces;

	/// <summary>
	/// Элемент справочника.
	/// </summary>
	public class Reference : BaseObject, IReference
	{
		#region Поля

		/// <summary>
		/// These are lazily created wrappers for Parent and Owner. They are reused across reads and
		/// rebound each time.
		/// </summary>
		private Reference m_ParentReference;
		private Reference m_OwnerReference;

		#endregion Поля

		public Reference(object parent) : base(parent)
		{
		}

		#region Свойства
		/// <summary>
		/// Возвращает или устанавливает код
		/// </summary>
		public string Code
		{
			get
			{ 
				// If the platform returns a non-string value, this cast throws.
				return (string)GetProperty("Code");
			}

			set  
			{ 
				SetProperty("Code", value );
			}       
		}

		public string Description
		{
			get
			{ 
				return  (string)GetProperty("Description");
			}

			set  
			{ 
				SetProperty("Description", value );
			}       
		}

		/// <summary>
		/// Возвращает родительский элемент текущего
		/// </summary>
		public IReference Parent
		{
			get
			{
				if( m_ParentReference == null )
				{
					m_ParentReference = new Reference(this);
				}
				// The parent wrapper is rebound on every read, so an earlier reference reflects
				// the latest parent.
				return (IReference)m_ParentReference.Update(GetProperty("Parent"));
			}
		}

		/// <summary>
		/// Владелец элемента
		/// </summary>
		public IReference Owner
		{
			get
			{
				if( this.m_OwnerReference == null )
				{
					this.m_OwnerReference = new Reference(this);
				}
				// The same caching applies as for Parent. One instance is reused for every Owner
				// read.
				return (IReference)this.m_OwnerReference.Update(GetProperty("Owner"));
			}
		}

		#endregion Свойства

		#region указанные в контроллере выше методы
	
		#region Методы, заимствованные из общего модуля 1-Спр
		// Методы, заимствованные из общего модуля 1-Спр
		/// <summary>
		/// Получить вид элемента
		/// </summary>
		/// <param name="Args">аргументы</param>
		/// <returns></returns>
		public string Kind(params object[] Args)
		{
			return (string)InvokeMethod("Kind", Args);
		}

		/// <summary>
		/// Получить вид элемента. Метод заимствован из модуля 1-Спр
		/// </summary>
		/// <returns></returns>
		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}
		#endregion

		#region Методы объекта

		// Методы объекта 
		/// <summary>
		/// Возвращает уровень, который имеет проверяемый элемент справочника
		/// </summary>
		/// <returns></returns>
		public int Level()
		{
			// The numeric answer is converted to int whatever numeric type the platform boxes.
			return Convert.ToInt32(InvokeMethod("Level"));
		}

		/// <summary>
		/// Проверяет является ли элемент группой
		/// </summary>
		/// <returns></returns>
		public bool IsGroup()
		{
			// The numeric answer is converted to bool. A value the helper treats as false means
			// the item is not a group.
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}

		/// <summary>
		/// Проверяет, входит ли проверяемый элемент справочника в группу "Группа"
		/// </summary>
		/// <returns></returns>
		public bool  BelongsToGroup(IReference Group)
		{
			// Group must be non-null, because only its Value is sent.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("BelongsToGroup", Group.Value ) )
				);
		}

		/// <summary>
		/// Получить выбранный пользователем элемент через диалог выбора
		/// </summary>
		/// <param name="Args">аргументы</param>
		/// <returns></returns>
		public bool Choose(params object[] Args)
		{
			return (
				TypesUtils.DoubleToBool(InvokeMethod("Choose", Args))
				);
		}

		/// <summary>
		/// Получить виды элементов для выбора
		/// </summary>
		/// <param name="Args">аргументы</param>
		/// <returns></returns>
		public string KindsForChoise(params object[] Args)
		{
			return (string)InvokeMethod("KindsForChoise", Args);
		}

		/// <summary>
		/// Отбирать только группы.
		/// True - выбираются только группы, False - только элементы
		/// </summary>
		/// <param name="Select">Если истина, выбираются группы, если ложь - элементы</param>
		/// <returns></returns>
		public bool SelectGroup(bool Select)
		{
			return (
				TypesUtils.DoubleToBool(InvokeMethod("SelectGroup", Select))
				);
		}

		/// <summary>
		/// Возвращает текущий элемент справочника.
		/// </summary>
		/// <returns>Текущий элемент справочника</returns>
		public IReference CurrentItem()
		{
			// Each call returns a new wrapper bound to the current item.
			return 
				(IReference)new Reference(this).Update(InvokeMethod("Currentltem"));
		}

		/// <summary>
		/// Возвращает полный код
		/// </summary>
		/// <returns>полный код</returns>
		public string FullCode()
		{
			return (string)InvokeMethod("FullCode");
		}

		/// <summary>
		/// Возвращает полное наименование
		/// </summary>
		/// <returns>полное наименование</returns>
		public string FullDescr()
		{
			return (string)InvokeMethod("FullDescr");
		}

		/// <summary>
		/// Ищет элемент
		/// </summary>
		/// <param name="Reference">Искомый элемент</param>
		/// <returns>Если 1 - нашел</returns>
		public bool FindItem(IReference Reference)
		{
			// Reference must be non-null. Only its Value reaches the platform.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("Findltem", Reference.Value))
				);
		}

		/// <summary>
		/// Ищет элемент по коду, флагу
		/// </summary>
		/// <param name="Code">Код</param>
		/// <param name="Flag">Флаг</param>
		/// <returns>Если 1 - эдемент найден</returns>
		public bool  FindByCode(string Code, int Flag)
		{
			// A true result means the search succeeded. The object is then positioned on the found
			// item.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("FindByCode", Code, Flag))
				);
		}

		/// <summary>
		/// Ищет элемент по наименованию
		/// </summary>
		/// <param name="Description">наименование</param>
		/// <param name="Args">аргументы</param>
		/// <returns></returns>
		public bool FindByDescr(string Description, params object[] Args)
		{
			// Description is sent first, followed by each of Args as a separate argument.
			object[] allArgs = new object[Args.Length + 1];
			allArgs[0] = Description;
			Args.CopyTo(allArgs, 1);
			return (
				TypesUtils.DoubleToBool(InvokeMethod("FindByDescr", allArgs))
				);
		}

		/// <summary>
		/// 	Поиск элемента по значению доп. реквизита текущего справочника, которое является уникальным.
		/// </summary>
		/// <param name="NameAttribute">Имя реквизита</param>
		/// <param name="Value">Значение реквизита</param>
		/// <param name="FlagGlobalSearch">Участвует в поиске: 	True - группы и элементы, False - только элементы.</param>
		/// <returns>Если  - нашел, то курсор установлен на данный элемент</returns>
		public bool FindByAttribute(string NameAttribute, object Value, bool FlagGlobalSearch)
		{
			// The bool is sent as is here, unlike SelectItems, which converts its flag to double.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("FindByAttribute", NameAttribute, Value, FlagGlobalSearch))
				);
		}
		#endregion

		#region Методы обхода

		// Методы обхода 
		/// <summary>
		/// Инициализирует цикл поиска.
		/// </summary>
		/// <returns></returns>
		public bool SelectItems()
		{
			// This defaults the loop flag to true.
			return this.SelectItems(true);
		}
		/// <summary>
		/// Инициализирует цикл поиска.
		/// </summary>
		/// <param name="Flag">Параметр цикла</param>
		/// <returns>Возвращает 1 при успешной инициализации</returns>
		public virtual bool SelectItems(bool Flag)
		{
			// The flag is sent as a double because the platform expects a numeric argument.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("SelectItems", TypesUtils.BoolToDouble(Flag)))
				);
		}

		/// <summary>
		/// Инициализирует цикл поиска по значению поиска.
		/// 
		/// </summary>
		/// <param name="NameProperty">Наименование реквизита</param>
		/// <param name="ValueProperty">Значение реквизита</param>
		/// <param name="Flag">Параметр цикла</param>
		/// <param name="ModeGroup">Режим выбора групп</param>
		/// <returns></returns>
		public bool SelectItemsByAttribute(string NameProperty, 
				object  ValueProperty, bool Flag, bool ModeGroup)
		{
			// The values are packed into an array so the params overload sends four separate
			// arguments. Both flags are converted to double first.
			object[] args = new object[]{
														NameProperty, 
														ValueProperty, 
														TypesUtils.BoolToDouble(Flag), 
														TypesUtils.BoolToDouble(ModeGroup)
																						 };
			return SelectItemsByAttribute(args);
		}

		/// <summary>
		/// Вызвать метод объекта с произвольным набором параметров
		/// </summary>
		/// <param name="Args">аргументы</param>
		/// <returns></returns>
		public bool SelectItemsByAttribute(params object[] Args)
		{
			return (
				TypesUtils.DoubleToBool(InvokeMethod("SelectItemsByAttribute", Args))
				);
		}

		/// <summary>
		/// Выбрать наборы
		/// </summary>
		/// <param name="Flag">Направление выборки</param>
		/// <returns></returns>
		public bool BackwardOrder(bool Flag)
		{
			return (
				TypesUtils.DoubleToBool(InvokeMethod("BackwardOrder", TypesUtils.BoolToDouble(Flag)))
				);
		}

		/// <summary>
		/// Получить очередной элемент
		/// </summary>
		/// <param name="Flag">Параметр цикла 0 не цикл, 1 цикл круг объектов по дочерним обьектам</param>
		/// <returns></returns>
		public virtual bool GetItem(bool Flag)
		{
			//освобождает ресурс
			InternalDispose();
			
			// Resources held for the previous item are released before fetching the next one.
			return (
				TypesUtils.DoubleToBool(InvokeMethod("GetItem", TypesUtils.BoolToDouble(Flag)))
				);
		}

		/// <summary>
		/// Устанавливает дату отбора элемнета справочника
		/// </summary>
		/// <param name="Date">Дата. Если параметр Истина, то применяется и для отбора записей из подчиненных справочников.</param>
		/// <param name="Flag">Флаг. Если параметр Истина, то применяется и для отбора записей из подчиненных справочников.</param>
		/// <returns>Дата</returns>
		public System.DateTime UseDate(System.DateTime Date, bool Flag)
		{
			// This unboxes a DateTime and throws if the platform returns another type.
			return 
				(System.DateTime)InvokeMethod("UseDate", Date, TypesUtils.BoolToDouble(Flag));
		}


		/// <summary>
		/// Назначить владельца для выработки списка
		///  
		/// </summary>
		/// <param name="Parent">Ссылка на владельца элементов справочника</param>
		/// <param name="Flag">Флаг</param>
		/// <returns>Ссылка на элемент справочника</returns>

		public IReference UseOwner(IReference Parent, bool Flag)
		{
			// Parent must be non-null. The result is a new wrapper each call.
			return 
				(IReference)(new Reference(this).Update(InvokeMethod("UseOwner", Parent.Value, TypesUtils.BoolToDouble(Flag))));
		}

		/// <summary>
		/// Определяет, что выборка по иерархии собственник-подчиненный выполняется по 
		/// подчиненным, а не по владельцу.
		/// 
		/// </summary>
		/// <returns></returns>
		public IReference UseParent()
		{
			return
				(IReference)(new Reference(this).Update(InvokeMethod("UseParent")));
		}

		/// <summary>
		/// Отбирать также вложенные иерархические соответственно
		/// </summary>
		/// <param name="Flag"></param>
		/// <returns></returns>
		public int IncludeChildren(bool Flag)
		{
			// The numeric platform result is converted to int.
			return (
				Convert.ToInt32(InvokeMethod("IncludeChildren", TypesUtils.BoolToDouble(Flag)))
				);
		}

		/// <summary>
		/// Упорядочить по коду элементов справочника
		/// </summary>
		public void OrderByCode()
		{
			InvokeMethod("OrderByCode");
		}

		/// <summary>
		/// Упорядочить по наименованию элементов справочника
		/// </summary>
		public void OrderByDescr()
		{
			InvokeMethod("OrderByDescr");
		}

		/// <summary>
		/// Упорядочить по указанному реквизиту элементов текущего справочника
		/// </summary>
		/// <param name="NameAttribute">Наименование реквизита</param>
		public void OrderByAttribute(string NameAttribute)
		{
			InvokeMethod("OrderByAttribute", NameAttribute);
		}
		#endregion

		#region Методы, специфические для объекта Элемент справочника
		// Методы, специфические для объекта Элемент справочника
        

		/// <summary>
		/// Создать новую группу. Метод заимствован из модуля 1-Спр
		/// </summary>
		/// <returns></returns>
		public void NewGroup()
		{
			InvokeMethod("NewGroup");
		}

		/// <summary>
		/// Вызывает формирование кода
		/// </summary>
		/// <param name="Prefix">Префикс для формирования кода</param>
		/// <returns>Код</returns>
		public string CodePrefix(string Prefix)
		{
			return 
				(string)InvokeMethod("CodePrefix", Prefix);
		}

		/// <summary>
		/// Устанавливает код элемента
		/// </summary>
		/// <param name="Prefix">Префикс</param>
		public void SetNewCode(string Prefix)
		{
			InvokeMethod("SetNewCode", Prefix);
		}
		#endregion

		#region Общие методы объектов

		// Общие  методы объектов 
		/// <summary>
		/// Установить тип объекта
		/// </summary>
		/// <param name="Args">аргументы</param>
		public void SetType(params object[] Args)
		{
			InvokeMethod("SetType", Args);
		}

		/// <summary>
		/// Создает новый объект
		/// </summary>
		public void New()
		{
			InvokeMethod("New");
		}

		/// <summary>
		/// Записать объект
		/// </summary>
		public void Write()
		{
			InvokeMethod("Write");
		}

		/// <summary>
		/// Удалить объект
		/// </summary>
		public void Delete()
		{
			InvokeMethod("Delete");
		}

		/// <summary>
		/// Блокировать объект в БД
		/// </summary>
		/// <param name="Lock"></param>
		/// <returns></returns>
		public bool Locking(bool Lock)
		{
			// The lock flag is sent as a double, and the numeric answer is converted back to bool.
			return
				TypesUtils.DoubleToBool(InvokeMethod("Locking", TypesUtils.BoolToDouble(Lock)));
		}

		/// <summary>
		/// Проверить УстановлнПризнакУдаления -это, кстати, метод а не свойство :)
		/// </summary>
		/// <returns></returns>
		public bool DeleteMark()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}

		/// <summary>
		/// Сбросить УстановлнПризнакУдаления
		/// </summary>
		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}

		/// <summary>
		/// Вызов метода объекта (не специализированного).
		/// </summary>
		/// <returns></returns>
		/// <param name="NameAttrib">Name Атрибута</param>
		public virtual object GetAttrib(string NameAttrib)
		{
			return InvokeMethod("GetAttrib", NameAttrib);
		}

		/// <summary>
		/// Получить значение свойства элемента справочника на дату
		/// </summary>
		/// <param name="Date"></param>
		/// <returns></returns>
		public object GetValue(System.DateTime Date)
		{
			return InvokeMethod("GetValue", Date);
		}

		/// <summary>
		/// Получает значение свойства элемента справочника на дату установленную методом UseDate
		/// </summary>
		/// <returns></returns>
		public object GetValue()
		{
			return 
				InvokeMethod("GetValue");

		}

		#endregion

		#endregion

		#region Методы, специфические для объекта Список документов

		/// <summary>
		/// Получить количество выбранных элементов. Метод заимствован из модуля 1-Спр
		/// </summary>
		/// <returns></returns>
		public double Selected()
		{
			// The count comes back as a double, not an int.
			return (double)InvokeMethod("Selected");
		}

		#endregion
	}
}
