/*
 * Wraps the 1C accounting totals object and forwards each member by name to the 1C method of the
 * same name through InvokeMethod. Numeric results come back as boxed doubles; members that report
 * success pass them through TypesUtils.DoubleToBool, and boolean arguments go the other way
 * through BoolToDouble. Account reuses one cached Account wrapper, rebinding it to the current
 * Account property on each read. Subconto creates a new child wrapper on every call, so it is
 * disposed with this object. Update must have bound a live value before any member is used.
 */
using System;
using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for BookkeepingTotals.
	/// </summary>
    public class BookkeepingTotals : BaseObject, IBookkeepingTotals
	{
        /// <summary>
        /// Created on the first Account read and kept for the life of this object, so repeated
        /// reads do not add more children.
        /// </summary>
        private global::SubcontoModels.Account m_Account;

        public BookkeepingTotals( object parent )
            : base( parent )
        {
		}

        #region IBookkeepingTotals Members

        public IAccount Account
        {
            get
            {
                if( m_Account == null) m_Account = new global::SubcontoModels.Account( this );
                // Each read fetches the property again and rebinds the same instance, so any
                // earlier reference to the returned account also sees the new value.
                return (IAccount)m_Account.Update( GetProperty( "Account" ) );
            }
        }

        public void PeriodD( DateTime start, DateTime end )
        {
            InvokeMethod( "PeriodD", start, end );
        }

        public void UseSubconto( ISubcontoKind subcontoKind )
        {
            // Passes the raw 1C object held by the wrapper; subcontoKind must be a BaseObject that
            // already holds a value.
            InvokeMethod( "UseSubconto", ( (BaseObject)subcontoKind ).Value );
        }

        public void UseSubconto( string IdentifierSubcontoKind )
        {
            InvokeMethod( "UseSubconto", IdentifierSubcontoKind );
        }

        public void UseSubconto( string SubcontoKind, string Subconto, int FilterType, bool ShowGroupItogi )
        {
            // The flag is converted through BoolToDouble before the call, while the other
            // arguments pass through unchanged.
            InvokeMethod( "UseSubconto", SubcontoKind, Subconto, FilterType, TypesUtils.BoolToDouble( ShowGroupItogi ) );
        }

        public double Calculate()
        {
            // The unboxing cast needs the call to return a boxed double; a result of any other
            // type throws InvalidCastException.
            return (double)InvokeMethod( "Calculate" );
        }

        public double DoQuery()
        {
            return (double)InvokeMethod( "DoQuery" );
        }

        public double DoQuery( DateTime start, DateTime end )
        {
            return (double)InvokeMethod( "DoQuery", start, end );
        }

        public bool DoQuery( DateTime start, DateTime end, string CodeAccount )
        {
            // This three-argument overload reads the result as a flag, unlike the other DoQuery
            // overloads, which return the raw number.
            return TypesUtils.DoubleToBool( InvokeMethod( "DoQuery", start, end, CodeAccount ) );
        }

        public void SelectSubconto()
        {
            InvokeMethod( "SelectSubconto" );
        }

        public void SelectSubconto( int index, string identifier )
        {
            // Fills the four middle arguments and the last one with integer zeros; the object
            // overload below passes the same positions as double zeros.
            InvokeMethod( "SelectSubconto", index, 0, 0, 0, 0, identifier, 0 );
        }

        public void SelectSubconto( object o, string identifier )
        {
            InvokeMethod( "SelectSubconto", o, (double) 0, (double) 0, (double) 0, (double) 0, identifier, (double) 0 );
        }

        public bool GetSubconto()
        {
            return TypesUtils.DoubleToBool( InvokeMethod( "GetSubconto" ) );
        }

        public bool GetSubconto( int index )
        {
            // The index argument selects which subconto to fetch.
            return TypesUtils.DoubleToBool( InvokeMethod( "GetSubconto", index ) );
        }

        public bool GetSubconto( int index, IReference SubcontoValue )
        {
            // Passes zero as the second argument and the raw value of SubcontoValue as the third.
            return TypesUtils.DoubleToBool( InvokeMethod( "GetSubconto", index, 0, ( (BaseObject)SubcontoValue ).Value ) );
        }

        /// <summary>
        /// Начальное дебетовое сальдо для указанного счета
        /// </summary>
        /// <param name="account"></param>
        /// <returns></returns>
        public double IDB(string account)
        {
            return (double)InvokeMethod("IDB", account);
        }

        /// <summary>
        /// Начальное кредитное сальдо для указанного счета
        /// </summary>
        /// <param name="account"></param>
        /// <returns></returns>
        public double ICB(string account)
        {
            return (double)InvokeMethod("ICB", account);
        }

        /// <summary>
        /// Конечное дебетовое сальдо для указанного счета
        /// </summary>
        /// <param name="account"></param>
        /// <returns></returns>
        public double FDB(string account)
        {
            return (double)InvokeMethod("FDB", account);
        }

        /// <summary>
        /// Passes TypeSymm as the only argument, in place of an account code.
        /// </summary>
        public double FDB( int TypeSymm)
        {
            return ( double )InvokeMethod("FDB", TypeSymm );
        }

        /// <summary>
        /// Passes the account code first and TypeSymm second.
        /// </summary>
        public double FDB(string account, string TypeSymm)
        {
            return (double)InvokeMethod("FDB", account, TypeSymm);
        }

        /// <summary>
        /// Конечное кредитное сальдо для указанного счета
        /// </summary>
        /// <param name="account"></param>
        /// <returns></returns>
        public double FCB(string account)
        {
            return (double)InvokeMethod("FCB", account);
        }

        /// <summary>
        /// Начальное дебетовое сальдо для текущего счета
        /// </summary>
        /// <returns></returns>
        public double IDB()
        {
            return (double)InvokeMethod("IDB");
        }

        /// <summary>
        /// Начальное кредитное сальдо для текущего счета
        /// </summary>
        /// <returns></returns>
        public double ICB()
        {
            return (double)InvokeMethod("ICB");
        }

        /// <summary>
        /// Конечное дебетовое сальдо для текущего счета
        /// </summary>
        /// <returns></returns>
        public double FDB()
        {
            return (double)InvokeMethod("FDB");
        }

        /// <summary>
        /// Конечное кредитное сальдо для текущего счета
        /// </summary>
        /// <returns></returns>
        public double FCB()
        {
            return (double)InvokeMethod("FCB");
        }

        public double SelectAccounts()
        {
            return (double)InvokeMethod("SelectAccounts");
        }

        public bool GetAccount()
        {
            // Unboxes to double before DoubleToBool, so a result of any other type throws
            // InvalidCastException here.
            return TypesUtils.DoubleToBool( (double)InvokeMethod( "GetAccount" ) );
        }

        public double GetAccount(string account)
        {
            // Returns the raw number rather than a flag, unlike the other GetAccount overloads.
            return (double)InvokeMethod("GetAccount", account);
        }

        public bool GetAccount(int id, string account)
        {
            return TypesUtils.DoubleToBool(InvokeMethod("GetAccount", id, account));
        }

        public ISubconto Subconto()
        {
            // Each call adds a new child wrapper under this object; it stays in the child list
            // until it or this object is disposed.
            return (ISubconto)new global::SubcontoModels.Subconto( this ).Update( InvokeMethod( "Subconto" ) );
        }

        public void IncludeSubAccounts(int flag)
        {
            InvokeMethod("IncludeSubAccounts", flag);
        }

        /// <summary>
        /// Базовое представление выбранного субконто
        /// </summary>
        /// <returns></returns>
        public string SubcontoPresentation()
        {
            return (string)InvokeMethod( "SubcontoPresentation" );
        }

        /// <summary>
        /// Получить базовое представление субконто указанного типа
        /// </summary>
        /// <param name="Id"></param>
        /// <returns></returns>
        public string SubcontoPresentation(int Id)
        {
            return (string)InvokeMethod("SubcontoPresentation", Id);
        }

        public bool SelectCurrencies()
        {
            return TypesUtils.DoubleToBool( InvokeMethod( "SelectCurrencies" ) );
        }

        public bool GetCurrency()
        {
            return TypesUtils.DoubleToBool( InvokeMethod( "GetCurrency" ) );
        }

        public object Currency
        {
            get
            {
                // Returned as the raw value from 1C, without a wrapper.
                return GetProperty( "Currency" );
            }
        }

        #endregion
    }
}
