/*
 * Declares what a wrapped 1C accounting operation exposes: header values, debit and credit sides,
 * selecting and reading operations and entries, and creating, writing and deleting them. Document
 * returns IDocument, whose Operation returns IOperation, so the two interfaces refer to each
 * other.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Accounting operation (операция) of the 1C platform and its entries.
	/// </summary>
	public interface IOperation
	{
		DateTime OperDate{get;set;}
		double OperSum{get;set;}
		IDocument Document{get;}
		double Sum{get;set;}
		IReference Currency{get;}
		double CurSum{get;set;}
		double Amount{get;set;}
		IDebitCredit Debit{get;}
		IDebitCredit Credit{get;}
		string Description{get;set;}

		bool SelectOpers(DateTime DateStart, DateTime DateEnd);
		/// <summary>
		/// Members taking params object[] accept any number and type of arguments, so the compiler
		/// checks neither.
		/// </summary>
		bool SelectOpersAndEntries(params object[] args);
		void UseSubconto(ISubcontoKind SubkontoKind, ISubconto Subconto);
		void UseCorSubconto(ISubcontoKind SubkontoKind, ISubconto Subconto);
		bool SelectByValue(params object[] args);
		bool GetOper();
		bool FindOper(IDocument Document);
		bool SelectEntries();
		bool GetEntry();
		bool EntrySelected();
		int EntriesCount();
		bool GetEntryByNumber(params object[] args);
		/// <summary>
		/// An entry is returned through this same interface.
		/// </summary>
		IOperation Entry(params object[] args);
		int EntryNumber();
		IChartOfAccounts ChartOfAccounts();
		int CorrespondenceNumber();
		bool ComplexEntry();
		int DocLineNum();
		string EntryPresentation(int Flag);
		string SubcontoPresentation();

		void SetType(params object[] args);
		void New();
		void WriteEntries();
		void Write();
		void Delete(int Flag);
		bool DeleteMark();
		void ClearDeleteMark();
		string GetTime();
		void SetTime(params object[] args);
		IDocument GetDocument();
		bool EntriesOn(int Flag);
		void NewEntry();
		void NewCorrespondence();
		bool CheckEntry();
		void DeleteEntry();
		object GetAttrib(string Name);
		void SetAttrib(string Name, object Value);
	}
}
