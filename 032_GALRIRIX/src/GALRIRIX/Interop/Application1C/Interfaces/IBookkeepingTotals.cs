using System;
using System.Windows.Forms;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Turnover object of 1C accounting, as described in the block below.
	/// </summary>
	public interface IBookkeepingTotals
	{
		/***********************************************************************
			Объект .ОбороткаБухгалтерии . Синтаксис помощник
			Вид 2
							 			 			 			 			 
Класс 4
	Абзац 3
	Ключ > Объект

Текст 5
	Классификация
	Объект Бухгалтерии с оборотами (сальдо) по счету Наименование Пояснение <br>
	Создание Создать(Счет, ВидСубконто1, …, ВидСубконто10,<br>
	   Начало, Конец, ПоВалюте, Количество, ПоОстаткам, ПоКоличеству); <br>
	Получение Счет, ВидСубконто1, ВидСубконто10 <br>
	   ОборотыОбъект.Счет, <br>
	   ОборотыОбъект.Субконто1, ОборотыОбъект.Субконто10 <br>
	   
	   
	Класс 4
	Абзац 3
	Ключ > Метод 
	Текст 5
Количество Выгрузить() <br>
Выгружает число элементов в текущем периоде вывода.<br>
Параметры отсутствуют. <br>
Возвращаемое значение - Число Число элементов в периоде<br>
Замечания <br>
Предварительный расчет оборотов объекта "Обороты", определяющего, за<br>
какой период (1 д, неделя, месяц, квартал, год) выводить обороты (в<br>
планшете не предусмотрен); <br>
определяется количество получаемых элементов.<br>
 <br>
Счет ВыбратьСчет(Индекс) <br>
Осуществляет выборку следующего счета и поля Счет устанавливает в его имя<br>
.<br>
Параметры:  Индекс - Число,<br>
     <br>
 <br>
		
		*/
		IAccount Account{get;}

		void PeriodD(DateTime start, DateTime end);
		void UseSubconto(ISubcontoKind subcontoKind);
		void UseSubconto(string IdentifierSubcontoKind);
		void UseSubconto(string SubcontoKind, string Subconto, int FilterType,bool ShowGroupItogi);
		double Calculate();
		double DoQuery();
		/// <summary>
		/// The DoQuery overloads return a double, except the one taking an account code, which
		/// returns bool.
		/// </summary>
		double DoQuery(DateTime start, DateTime end);
		bool DoQuery(DateTime start, DateTime end, string CodeAccount);
		void SelectSubconto();
		void SelectSubconto(int index, string identifier);
		void SelectSubconto(object o, string identifier);
		bool GetSubconto();
		bool GetSubconto(int index);
		/// <summary>
		/// The GetSubconto overloads select by current position, by index, or by index with a
		/// reference value.
		/// </summary>
		bool GetSubconto(int index, IReference SubcontoValue);

		string SubcontoPresentation();
		string SubcontoPresentation(int Id);
		/// <summary>
		/// IDB, ICB, FDB and FCB each come both with an account code and without one.
		/// </summary>
		double IDB(string account);
		double ICB(string account);
		double FDB(string account);
		double FCB(string account);
		double IDB();
		double ICB();
		double FDB();
		double FCB();
		double SelectAccounts();
		bool SelectCurrencies();
		bool GetAccount();
		double GetAccount(string account);
		bool GetAccount(int id, string account);
		ISubconto Subconto();
		void IncludeSubAccounts(int flag);
		bool GetCurrency();
		object Currency{get;}
	}
}
