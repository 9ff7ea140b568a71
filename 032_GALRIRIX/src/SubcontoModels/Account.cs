/*
 * Wraps a 1C account object, mapping each property and method by name onto BaseObject's reflective
 * calls. Boolean values cross the boundary as numbers: getters and results go through
 * TypesUtils.DoubleToBool, and arguments and setters go through BoolToDouble. Members that take
 * another wrapper pass its raw Value. Members that return an account, chart of accounts or
 * subconto kind build a new child wrapper under this account on each call and bind it with Update.
 * Count-like results are converted with Convert.ToInt32.
 */
namespace SubcontoModels
{
	using System;
	using GALRIRIX.Interop.Application1C.Interfaces;
	using GALRIRIX.Interop.Application1C;
	using GALRIRIX.Interop.Application1C.Objects;

	/// <summary>
	/// Summary description for Account8.
	/// </summary>
	internal class Account : GALRIRIX.Interop.Application1C.Objects.BaseObject, IAccount
	{
		public Account(object parent) : base(parent)
		{
		}

		#region IAccount Members
		public string Code 
		{
			get{return (string)GetProperty("Code");}
			set{SetProperty("Code", value);}
		}

		public string Description 
		{
			get{return (string)GetProperty("Description");}
			set{SetProperty("Description", value);}
		}

		public bool IsCurrency 
		{
			get{return TypesUtils.DoubleToBool(GetProperty("IsCurrency"));}
			// The setter stores the flag as a number through BoolToDouble, matching how the getter
			// reads it back.
			set{SetProperty("IsCurrency", TypesUtils.BoolToDouble(value));}
		}

		public bool IsAmount 
		{
			get{return TypesUtils.DoubleToBool(GetProperty("IsAmount"));}
			set{SetProperty("IsAmount", TypesUtils.BoolToDouble(value));}
		}

		public bool IsSingle 
		{
			get{return TypesUtils.DoubleToBool(GetProperty("IsSingle"));}
			set{SetProperty("IsSingle", TypesUtils.BoolToDouble(value));}
		}

		public bool IsActive 
		{
			get{return TypesUtils.DoubleToBool(GetProperty("IsActive"));}
			set{SetProperty("IsActive", TypesUtils.BoolToDouble(value));}
		}

		public bool SelectAccounts()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("SelectAccounts"));
		}

		public bool GetAccount(bool Flag)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("GetAccount", TypesUtils.BoolToDouble(Flag)));
		}

		public bool Choose(params object[] Args)
		{
			// Args is handed to InvokeMethod as its params array, so its elements become separate
			// arguments to the 1C method.
			return TypesUtils.DoubleToBool(InvokeMethod("Choose", Args));
		}

		public bool FindByCode(string Code)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("FindByCode", Code));
		}

		public bool FindAccount(IAccount Account)
		{
			// Account must implement IBaseObject; its raw value is passed, not the wrapper.
			return TypesUtils.DoubleToBool(InvokeMethod("FindAccount", ((IBaseObject)Account).Value));
		}

		public bool DefinedInConfiguration()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DefinedInConfiguration"));
		}

		public string Kind()
		{
			return (string)InvokeMethod("Kind");
		}

		public string KindPresent()
		{
			return (string)InvokeMethod("KindPresent");
		}

		public IChartOfAccounts ChartOfAccounts()
		{
            // A new child on every call; repeated calls keep adding children until this account is
            // disposed.
            return (IChartOfAccounts)new global::Accounting.ChartOfAccounts(this).Update(InvokeMethod("ChartOfAccounts"));
		}

		public bool IsGroup()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("IsGroup"));
		}

		public int Level()
		{
			// If 1C returns a double, Convert.ToInt32 rounds it to the nearest even integer rather
			// than truncating, so 2.5 becomes 2 and 3.5 becomes 4.
			return Convert.ToInt32(InvokeMethod("Level"));
		}

		public IAccount CurAccount()
		{
			// The result is a new wrapper distinct from this one, even when 1C returns the same
			// underlying object.
			return (IAccount)new Account(this).Update(InvokeMethod("CurAccount"));
		}

		public bool DeleteMark()
		{
			return TypesUtils.DoubleToBool(InvokeMethod("DeleteMark"));
		}

		public int SelectGroup(bool Flag)
		{
			return Convert.ToInt32(InvokeMethod("SelectGroup", TypesUtils.BoolToDouble(Flag)));
		}

		public bool BelongsToGroup(IAccount Account)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("BelongsToGroup", ((IBaseObject)Account).Value));
		}

		public int SubcontoCount()
		{
			return Convert.ToInt32(InvokeMethod("SubcontoCount"));
		}

		public ISubcontoKind SubcontoKind(params object[] Args)
		{
			// Args pass through unchanged, as in Choose, and the result is wrapped as a new child
			// subconto kind.
			return (ISubcontoKind)new global::SubcontoKindModels.SubcontoKind(this).Update(InvokeMethod("SubcontoKind", Args));
		}

		public bool TurnoversOnly(int NoSubconto, bool TurnoversOnly)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("TurnoversOnly", NoSubconto, TypesUtils.BoolToDouble(TurnoversOnly)));
		}

		public bool AccountingBySum(int NoSubconto, bool AccountingBySum)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingBySum", NoSubconto, TypesUtils.BoolToDouble(AccountingBySum)));
		}

		public bool AccountingByCurrencySum(int NoSubconto, bool AccountingBySum)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByCurrencySum", NoSubconto, TypesUtils.BoolToDouble(AccountingBySum)));
		}

		public bool AccountingByAmount(int NoSubconto, bool AccountingByAmount)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("AccountingByAmount", NoSubconto, TypesUtils.BoolToDouble(AccountingByAmount)));
		}

		public DateTime UseDate(DateTime Date)
		{
			// The result is unboxed to DateTime, so the 1C method must return one or the cast
			// throws.
			return (DateTime)InvokeMethod("UseDate", Date);
		}

		public IChartOfAccounts UseChartOfAccounts(IChartOfAccounts ChartOfAccounts)
		{
		    return (IChartOfAccounts)new global::Accounting.ChartOfAccounts(this).Update(InvokeMethod("UseChartOfAccounts", ((IBaseObject)ChartOfAccounts).Value));
		}

		public IAccount Parent(int Level)
		{
			return (IAccount)new Account(this).Update(InvokeMethod("Parent", Level));
		}

		public IAccount UseParent(IAccount Parent, bool Flag)
		{
			// Parent is unwrapped and Flag converted to a number, then the result is wrapped as a
			// new child account.
			return (IAccount)new Account(this).Update(InvokeMethod("UseParent", ((IBaseObject)Parent).Value, TypesUtils.BoolToDouble(Flag)));
		}

		public string SubAccountCode()
		{
			return (string)InvokeMethod("SubAccountCode");
		}

		public bool Locking(bool Lock)
		{
			return TypesUtils.DoubleToBool(InvokeMethod("Locking", TypesUtils.BoolToDouble(Lock)));
		}

		public void New(bool SubAccount)
		{
			// The boolean is sent as a number through BoolToDouble, as for every flag argument in
			// this class.
			InvokeMethod("New", TypesUtils.BoolToDouble(SubAccount));
		}

		public void SetType(params object[] Args)
		{
			InvokeMethod("SetType", Args);
		}

		public void Write()
		{
			InvokeMethod("Write");
		}

		public void Delete(bool Mark)
		{
			InvokeMethod("Delete", TypesUtils.BoolToDouble(Mark));
		}

		public void ClearDeleteMark()
		{
			InvokeMethod("ClearDeleteMark");
		}

		#endregion
	}
}
