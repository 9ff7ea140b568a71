/*
 * Declares what a wrapped 1C catalog exposes: code, description and related items, search, ordered
 * selection of items, and creating, writing and deleting them. Parent, Owner, CurrentItem,
 * UseOwner and UseParent all return IReference, so related items go through this same interface.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Catalog (справочник) of the 1C platform: an item cursor with its attributes.
	/// </summary>
	public interface IReference : IBaseObject
	{
		string Code{get;set;}
		string Description{get;set;}
		IReference Parent{get;}
		IReference Owner{get;}

		string Kind(params object[] Args);
		string KindPresent();
		int Level();
		bool IsGroup();
		bool BelongsToGroup(IReference Group);
		bool Choose(params object[] Args);
		string KindsForChoise(params object[] Args);
		bool SelectGroup(bool Select);
		IReference CurrentItem();
		string FullCode();
		string FullDescr();
		bool FindItem(IReference Reference);
		bool FindByCode(string Code, int Flag);
		bool FindByDescr(string Description, params object[] Args);
		bool FindByAttribute(string NameAttribute, object Value, bool FlagGlobalSearch);

		bool SelectItems();
		bool SelectItems(bool Flag);
		/// <summary>
		/// The typed overload takes attribute name, value and two flags; the params form below
		/// accepts any argument list unchecked.
		/// </summary>
		bool SelectItemsByAttribute(string NameProperty, object ValueProperty, bool Flag, bool ModeGroup);
		bool SelectItemsByAttribute(params object[] Args);
		bool BackwardOrder(bool Flag);
		bool GetItem(bool Flag);
		DateTime UseDate(DateTime Date, bool Flag);
		IReference UseOwner(IReference Parent, bool Flag);
		IReference UseParent();
		int IncludeChildren(bool Flag);
		void OrderByCode();
		void OrderByDescr();
		void OrderByAttribute(string NameAttribute);

		void NewGroup();
		string CodePrefix(string Prefix);
		void SetNewCode(string Prefix);
		void SetType(params object[] Args);
		void New();
		void Write();
		void Delete();
		bool Locking(bool Lock);
		bool DeleteMark();
		void ClearDeleteMark();
		object GetAttrib(string NameAttrib);
		/// <summary>
		/// GetValue has a dated and an undated overload; both return object, so callers must cast.
		/// </summary>
		object GetValue(DateTime Date);
		object GetValue();
		/// <summary>
		/// Unlike IsGroup, this returns a double rather than a bool.
		/// </summary>
		double Selected();
	}
}
