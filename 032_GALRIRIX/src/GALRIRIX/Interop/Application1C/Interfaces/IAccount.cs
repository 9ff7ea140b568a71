/*
 * Contract for an account object of the 1C platform, whose field names are listed in the block
 * comment inside it. Code and Description are text properties, followed by four boolean flags. The
 * methods cover selecting and finding accounts, moving through the account hierarchy by level,
 * parent and group, per-subconto accounting settings, and creating, writing and deleting the
 * account.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface IAccount
	{
		/* -------------------------------------------------------------------------------------
			  Метод синтаксический помощник
			 -------------------------------------------------------------------------------------
			 Объект .Счет .
			 Для полей
			 Код
			 Наименование
			 ПометкаУдаления
			 Валютный
			 ВидСчета
			 ЗапретитьИспользоватьВПроводках
			 Описание
			 Объемный
			 ЗапретитьКорректировку
			 ОтдельныйНаименьшийИтогВРазрезеСубсчетов
			 Параметры
			 Реквизиты
			 Таблицы
			 Форматный
			 Функции
			 
			 */
		
		System.String	Code{get;set;}
		System.String	Description{get;set;}

		bool	IsCurrency{get;set;}
		bool	IsAmount{get;set;}
		bool	IsSingle{get;set;}
		bool	IsActive{get;set;}

	
		// Методы синтекставический помощник
		bool SelectAccounts();
		bool GetAccount(bool Flag);
		bool Choose(params object[] Args);
		bool FindByCode(string Code);
		bool FindAccount(IAccount Account);
		bool DefinedInConfiguration();
		string Kind();
		string KindPresent();
		IChartOfAccounts ChartOfAccounts();
		bool IsGroup();
		int Level();
		IAccount CurAccount();
		bool DeleteMark();
		int SelectGroup(bool Flag);
		bool BelongsToGroup(IAccount Account);
		int SubcontoCount();
		ISubcontoKind SubcontoKind(params object[] Args);
		/// <summary>
		/// Each of these four takes a subconto number and a flag and returns a bool; methods such
		/// as Choose and SubcontoKind take their arguments as an object array.
		/// </summary>
		bool TurnoversOnly(int NoSubconto,bool TurnoversOnly);
		bool AccountingBySum(int NoSubconto,bool AccountingBySum);
		bool AccountingByCurrencySum(int NoSubconto,bool AccountingBySum);
		bool AccountingByAmount(int NoSubconto,bool AccountingByAmount);
		System.DateTime UseDate(System.DateTime Date);
		IChartOfAccounts UseChartOfAccounts(IChartOfAccounts ChartOfAccounts);
		IAccount Parent(int Level);
		IAccount UseParent(IAccount Parent,bool Flag);
		string SubAccountCode();
		bool Locking(bool Lock);
		void New(bool SubAccount);
		void SetType(params object[] Args);
		void Write();
		void Delete(bool Mark);

		void ClearDeleteMark();
	}
}
