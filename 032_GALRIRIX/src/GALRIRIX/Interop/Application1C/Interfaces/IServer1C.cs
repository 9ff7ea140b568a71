/*
 * Declares a 1C connection whose four Initialize overloads return bool, whose Create methods
 * return interface-typed wrappers, and whose EvalExpr and ExecuteBatch take program text as a
 * string.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Connection to a 1C platform: Initialize connects, the Create methods wrap its objects.
	/// </summary>
	public interface IServer1C : IBaseObject
	{
		ISubcontoKinds SubcontoKinds{get;}

		IEnum Enum(string name);
		bool Initialize(bool ShowSplash);
		bool Initialize(bool ShowSplash, bool Monopoly);
		bool Initialize(string ConnectionString);
		/// <summary>
		/// The overloads differ only in which of splash, monopoly and connection string are given.
		/// </summary>
		bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString);

		IAccount CreateAccount();
		IBookkeepingTotals CreateBookkeepingTotals();
		IEnum CreateEnum(string name);
		IOperation CreateOperation();
		IReference CreateReference();
		IReference CreateReference(string name);
		ISubcontoKinds CreateSubcontoKinds();
		IMetadata CreateMetadata();

		bool ExecuteBatch(string programm);
		object EvalExpr(string programm);
		DateTime MinDate();
		DateTime EndOfCalculatedPeriodBT();
		object GetEmptyValue();
		object GetEmptyValue(object Obj);
		object GetEmptyValue(string IdentifierObj);
	}
}
