using System;

namespace Accounting {
	/// <summary>
	/// Проводка.
	/// </summary>
	internal class AccountingOperation : GALRIRIX.Interop.Application1C.Objects.BaseObject, GALRIRIX.Interop.Application1C.Interfaces.IOperation
	{
		/// <summary>
		/// Each wrapper is created on first read and kept for the life of this entry. Every later
		/// read rebinds the same wrapper to the current platform value through Update.
		/// </summary>
		private GALRIRIX.Interop.Application1C.Objects.Document m_Document;
		private GALRIRIX.Interop.Application1C.Objects.Reference m_Currency;
		private global::SubcontoModels.DebitCredit m_Debit;
		private global::SubcontoModels.DebitCredit m_Credit;

		public AccountingOperation(object parent) : base(parent)
		{
		}

		#region Свойства : IOperation members

		/// <summary>
		/// Дата проводки.
		/// </summary>
		public System.DateTime OperDate
		{
			get
			{ 
				// This unboxes the value, so the platform must return a boxed DateTime. Any other
				// value type throws InvalidCastException.
				return  (System.DateTime)GetProperty("OperDate");
			}

			set  
			{ 
				SetProperty("OperDate", value );
			}       
		}

		/// <summary>
		/// Сумма проводки.
		/// </summary>
		public double OperSum
		{
			get
			{ 
				// This unboxes a boxed double. If the platform returns an int or decimal, the cast
				// throws.
				return  (double)GetProperty("OperSum");
			}

			set  
			{ 
				SetProperty("OperSum", value );
			}       
		}

		/// <summary>
		/// Возвращает документ, сделавший проводку.
		/// </summary>
		public GALRIRIX.Interop.Application1C.Interfaces.IDocument Document
		{
			get
			{
				// The document wrapper is cached. Two reads return the same instance, so a
				// reference kept from an earlier read shows the newer value after the next read.
				if( m_Document == null )
				{
					m_Document = new GALRIRIX.Interop.Application1C.Objects.Document(this);
				}
				// Update binds the cached wrapper to whatever the platform currently returns for
				// Document.
				return (GALRIRIX.Interop.Application1C.Interfaces.IDocument)(m_Document.Update(GetProperty("Document")));
			}
		}

		/// <summary>
		/// Сумма проводки в валюте учета.
		/// </summary>
		public double Sum
		{
			get
			{ 
				return  (double)GetProperty("Sum");
			}

			set  
			{ 
				SetProperty("Sum", value );
			}       
		}

		/// <summary>
		/// Валюта операции.
		/// </summary>
		public GALRIRIX.Interop.Application1C.Interfaces.IReference Currency
		{
			get
			{
				// The currency wrapper is cached in the same way as Document. Repeated reads share
				// one instance.
				if( m_Currency  == null )
				{
					m_Currency = new GALRIRIX.Interop.Application1C.Objects.Reference(this);
				}
				return (GALRIRIX.Interop.Application1C.Interfaces.IReference)(m_Currency.Update(GetProperty("Currency")));
			}
		}

		/// <summary>
		/// Сумма проводки в валюте операции.
		/// </summary>
		public double CurSum
		{
			get
			{ 
				return  (double)GetProperty("CurSum");
			}

			set  
			{ 
				SetProperty("CurSum", value );
			}       
		}

		/// <summary>
		/// Количество по проводке.
		/// </summary>
		public double Amount
		{
			get
			{ 
				return  (double)GetProperty("Amount");
			}

			set  
			{ 
				SetProperty("Amount", value );
			}       
		}

		/// <summary>
		/// Счет по дебету проводки.
		/// </summary>
		public GALRIRIX.Interop.Application1C.Interfaces.IDebitCredit Debit
		{
			get
			{
				// Debit and Credit each keep their own wrapper, so the two sides never share an
				// instance.
				if( m_Debit == null )
				{
					m_Debit = new global::SubcontoModels.DebitCredit(this);
				}
				return (GALRIRIX.Interop.Application1C.Interfaces.IDebitCredit)(m_Debit.Update(GetProperty("Debit")));
			}
		}

		/// <summary>
		/// Счет по кредиту проводки.
		/// </summary>
		public GALRIRIX.Interop.Application1C.Interfaces.IDebitCredit Credit
		{
			get
			{
				if( m_Credit == null )
				{
					m_Credit = new global::SubcontoModels.DebitCredit(this);
				}
				return (GALRIRIX.Interop.Application1C.Interfaces.IDebitCredit)(m_Credit.Update(GetProperty("Credit")));
			}
		}

		/// <summary>
		/// Содержание  текущей проводки.
		/// </summary>
		public string Description
		{
			get
			{
				// If the platform returns null, ToString throws NullReferenceException.
				return GetProperty("Description").ToString();
			}

			set
			{
				SetProperty("Description", value);
			}
		}

		#endregion

		#region Методы : IOperation Members 

		# region Основные методы
      
		/// <summary>
		/// Выбрать отборы движений
		/// </summary>
		/// <param name="DateStart">начало периода</param>
		/// <param name="DateEnd">конец периода</param>
		/// <returns></returns>
		public bool  SelectOpers(System.DateTime DateStart, System.DateTime DateEnd)
		{
			// The platform answers with a number. DoubleToBool turns that answer into the bool
			// result.
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("SelectOpers", DateStart, DateEnd))
				);
		}

		/// <summary>
		/// Выбрать проводки
		/// </summary>
		/// <param name="args">Выборка всех движений документов</param>
		/// <returns></returns>
		public bool  SelectOpersAndEntries(params object[] args)
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("SelectOpersAndEntries", args))
				);
		}

		/// <summary>
		/// Определить конкретный вид субконто по которому выбирать обороты/остатки
		/// </summary>
		/// <param name="SubkontoKind">Вид субконто</param>
		/// <param name="Subconto">Субконто</param>
		public void  UseSubconto(GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKind SubkontoKind,GALRIRIX.Interop.Application1C.Interfaces.ISubconto Subconto)
		{
			// Only the Value of each wrapper is sent, so both arguments must be non-null.
			InvokeMethod("UseSubconto", SubkontoKind.Value, Subconto.Value);
		}

		/// <summary>
		/// Определить конкретный вид корреспондирующего субконто по которому выбирать обороты/остатки
		/// </summary>
		/// <param name="SubkontoKind">Вид субконто</param>
		/// <param name="Subconto">Субконто</param>
		public void  UseCorSubconto(GALRIRIX.Interop.Application1C.Interfaces.ISubcontoKind SubkontoKind,GALRIRIX.Interop.Application1C.Interfaces.ISubconto Subconto)
		{
			InvokeMethod("UseCorSubconto", SubkontoKind.Value, Subconto.Value);
		}

		/// <summary>
		/// Выбрать операции 1С по конкретному значению поискового элемента 
		/// </summary>
		/// <param name="args">Поисковый элемент</param>
		/// <returns></returns>
		public bool SelectByValue(params object[] args)
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("SelectByValue", args))
				);
		}

		/// <summary>
		/// Получить очередную операцию полученную в результате выполнения метода SelectOpers или SelectByValue
		/// </summary>
		public bool GetOper()
		{
			// Call this only after SelectOpers or SelectByValue. It advances to the next operation
			// and returns false when none remain.
			return 
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("GetOper"));
		}

		/// <summary>
		/// Найти нужную операцию
		/// </summary>
		/// <param name="Document">документ</param>
		/// <returns></returns>
		public bool  FindOper(GALRIRIX.Interop.Application1C.Interfaces.IDocument Document)
		{
			// Document must be non-null, because only its Value is sent.
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("FindOper", Document.Value))
				);
		}

		/// <summary>
		/// Выбрать проводки для текущей операции
		/// </summary>
		/// <returns></returns>
		public bool SelectEntries()
		{
			// Start the entry loop for the current operation here, then read entries one by one
			// with GetEntry.
			return 
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("SelectEntries"));
		}

		/// <summary>
		/// Получить очередную проводку
		/// </summary>
		/// <returns></returns>
		public bool GetEntry()
		{
			return 
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("GetEntry"));
		}

		/// <summary>
		/// Найти выбранную проводку
		/// </summary>
		/// <returns></returns>
		public bool EntrySelected()
		{
			return 
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("EntrySelected"));
		}

		/// <summary>
		/// Определить количество проводок у документа
		/// </summary>
		/// <returns></returns>
		public int EntriesCount()
		{
			// The result is first unboxed as double and then truncated toward zero. For example,
			// 3.0 gives 3. Unboxing fails unless the boxed value is a double.
			return 
				(int)(double)InvokeMethod("EntriesCount");
		}

		/// <summary>
		/// Выбрать из всего набора проводок операции одну проводку
		/// </summary>
		/// <param name="args">аргументы</param>
		/// <returns></returns>
		public bool GetEntryByNumber(params object[] args)
		{
			// The args are passed on unchanged. Their meaning is defined by the platform method.
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("GetEntryByNumber", args))
				);
		}

		/// <summary>
		/// Выбрать из всего набора проводок операции одну проводку
		/// </summary>
		/// <param name="args">аргументы</param>
		/// <returns></returns>
		public GALRIRIX.Interop.Application1C.Interfaces.IOperation Entry(params object[] args)
		{
			// GetEntryByNumber answers only a flag: it makes that entry the operation's current one,
			// so this operation, whose Sum, Debit and Credit then read it, is returned; null when
			// there is no such entry.
			return 
				GetEntryByNumber(args) ? this : null;
		}

		/// <summary>
		/// Определить номер проводки
		/// </summary>
		/// <returns></returns>
		public int EntryNumber()
		{
			// The platform boxes the number as a double; it is unboxed as such and truncated.
			return 
				(int)(double)InvokeMethod("EntryNumber");
		}


		/// <summary>
		/// Определить счета
		/// </summary>
		/// <returns></returns>
		public GALRIRIX.Interop.Application1C.Interfaces.IChartOfAccounts ChartOfAccounts()
		{
			// Each call returns a new ChartOfAccounts wrapper. Callers should keep it rather than
			// call again for each use.
			return 
				(GALRIRIX.Interop.Application1C.Interfaces.IChartOfAccounts)new global::Accounting.ChartOfAccounts(this).Update(InvokeMethod("ChartOfAccounts"));
		}

		/// <summary>
		/// Определить номер корреспонденции
		/// </summary>
		/// <returns></returns>
		public int CorrespondenceNumber()
		{
			return 
				(int)(double)InvokeMethod("CorrespondenceNumber");
		}

		/// <summary>
		/// Определить сложную ли проводку выполняет текущая проводка
		/// </summary>
		/// <returns></returns>
		public bool  ComplexEntry()
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("ComplexEntry"))
				);
		}

		/// <summary>
		/// Получить номер строки в документе
		/// </summary>
		/// <returns></returns>
		public int DocLineNum()
		{
			return
				(int)(double)InvokeMethod("DocLineNum");
		}

		/// <summary>
		/// Получить простроковое представление текущей проводки
		/// </summary>
		/// <param name="Flag">Флаг</param>
		/// <returns></returns>
		public string EntryPresentation(int Flag)
		{
			// The cast throws if the platform returns anything other than a string.
			return 
				(string)InvokeMethod("EntryPresentation", Flag);
		}

		/// <summary>
		/// Получить простроковое представление субконто
		/// </summary>
		/// <returns>Представления субконто</returns>
		public string  SubcontoPresentation()
		{
			return 
				(string)InvokeMethod("SubcontoPresentation");
		}
		#endregion

		#region Методы, специфические для объекта Операция

		/// <summary>
		/// Определить правило расчета сумм в проводках
		/// </summary>
		/// <param name="args"> </param>
		/// <returns></returns>
		public void SetType(params object[] args)
		{
			InvokeMethod("SetType", args);
		}

		#endregion

		#region Общие методы объектов

		// Общие  методы объектов 
		/// <summary>
		/// Создает новый объект
		/// </summary>
		public void  New()
		{
			InvokeMethod("New");
		}

		/// <summary>
		/// Записать объект
		/// </summary>
		public void WriteEntries()
		{
			InvokeMethod("WriteEntries");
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
		/// <param name="Flag">Флаг</param>
		public void Delete(int Flag)
		{
			InvokeMethod("Delete", Flag);
		}

		/// <summary>
		/// Проверить УстановлнПризнакУдаления -это, кстати, метод а не свойство :)
		/// </summary>
		/// <returns></returns>
		public bool  DeleteMark()
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"))
				);
		}

		/// <summary>
		/// Сбросить УстановлнПризнакУдаления
		/// </summary>
		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}


		/// <summary>
		/// Учитывает в в документах время ГГГГММДДЧЧММСС
		/// </summary>
		/// <returns></returns>
		public string GetTime()
		{
			return (string)InvokeMethod("GetTime");
		}
		/// <summary>
		/// Устанавливает время ГГГГММДДЧЧММСС
		/// </summary>
		/// <param name="args"> </param>
		public void SetTime( params object[] args)
		{
			InvokeMethod("SetTime", args);
		}

		/// <summary>
		/// Получает документ
		/// </summary>
		/// <returns></returns>
		public GALRIRIX.Interop.Application1C.Interfaces.IDocument GetDocument()
		{
			// A fresh Document wrapper is created each time. It is independent of the cached one
			// returned by the Document property.
			return (GALRIRIX.Interop.Application1C.Interfaces.IDocument)new GALRIRIX.Interop.Application1C.Objects.Document(this).Update(InvokeMethod("GetDocument"));
		}

		public bool EntriesOn(int Flag)
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("EntriesOn", Flag))
				);
		}

		/// <summary>
		/// Создает проводку
		/// </summary>
		public void NewEntry()
		{
			InvokeMethod("NewEntry");
		}

		/// <summary>
		/// Создает корреспонденцию
		/// </summary>
		public void NewCorrespondence()
		{
			InvokeMethod("NewCorrespondence");
		}

		/// <summary>
		/// Проверяет проводки
		/// </summary>
		/// <returns></returns>
		public bool CheckEntry()
		{
			return (
				GALRIRIX.Interop.Application1C.TypesUtils.DoubleToBool(InvokeMethod("CheckEntry"))
				);
		}

		/// <summary>
		/// Удаляет проводки
		/// </summary>
		public void DeleteEntry()
		{
			InvokeMethod("DeleteEntry");
		}

		/// <summary>
		/// Вызов метода объекта (не специализированного).
		/// </summary>
		/// <returns></returns>
		/// <param name="Name">Имя</param>
		public object GetAttrib(string Name)
		{
			// The value comes back untyped. The caller must cast it to the attribute's type.
			return (object)InvokeMethod("GetAttrib", Name);
		}

		/// <summary>
		/// Изменить значение реквизита без записи
		/// </summary>
		/// <param name="Name">имя реквизита</param>
		/// <param name="Value">новое значение</param>
		public void SetAttrib(string Name,object Value)
		{
			// The value is set on the object in memory only. Write must be called to store it.
			InvokeMethod("SetAttrib", Name, Value);
		}
		#endregion 

		#endregion
	}
}
