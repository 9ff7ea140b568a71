/*
 * Common base for the 1C server wrappers. The public constructor turns a ProgID into a type and
 * creates the instance. The Create* methods wrap whatever the version-specific CreateObject
 * returns. Here the virtual Initialize, CreateObject, CreateReference(string), CreateMetadata and
 * EvalExpr return false or null, so they only do work when a subclass such as Server1C overrides
 * them. The shorter Initialize overloads all funnel into the three-argument one.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using SubcontoModels;
using Accounting;

namespace GALRIRIX.Interop.Application1C.Objects
{
    public class Server1CBase : BaseObject, IServer1C
    {
        #region Constructor

        /// <summary>
        /// Ignores parent, passes null to the base and creates no instance.
        /// </summary>
        protected Server1CBase(object parent) : base(null){ }

        public Server1CBase(string type1C) : base(null)
        {
            // The ProgID is resolved to a class of the program (no COM). Null means the server is not
            // registered, hence the exception below.
            m_Type = ProgIdTypes.GetTypeFromProgID(type1C);

            if (m_Type == null)
                throw new ApplicationException("Не удалось создать объект 1C.Предприятие.\r\nПроверьте, что программа 1С.Предприятие корректно установлена на данной машине.");

            // Runs only after the null check, so it is never reached with an unresolved type.
            CreateInstance();
            m_Log.Info("Create COM App1c");
        }

        #endregion

        #region Properties

        protected object RMTrade
        {
            get { return GetProperty("RMTrade"); }
        }

        /// <summary>
        /// Created once per server and then reused by every read of SubcontoKinds.
        /// </summary>
        private SubcontoKinds _subcontoKinds;
		
		public ISubcontoKinds SubcontoKinds
		{
			get
            {
                // Each read passes the current "SubcontoKinds" property to the same cached wrapper
                // through Update.
                if (_subcontoKinds == null) _subcontoKinds = new SubcontoKinds(this);
				return (ISubcontoKinds)_subcontoKinds.Update(GetProperty("SubcontoKinds"));
			}
		}
		
		#endregion

        #region IServer1C Members

		public IEnum Enum(string name)
		{
			// Calls the server's Enum method directly. CreateEnum instead goes through
			// CreateObject, which yields null unless overridden.
			return (IEnum)new Enum(this).Update(InvokeMethod("Enum", name));
		}
		
        public virtual bool Initialize(bool ShowSplash)
        {
            // With only the splash flag given, the server opens in monopoly mode and without a
            // connection string.
            return Initialize(ShowSplash, true, null);
        }

        public bool Initialize(bool ShowSplash, bool Monopoly)
        {
            return Initialize(ShowSplash, Monopoly, null);
        }

        public bool Initialize(string ConnectionString)
        {
            // With only a connection string given, the splash is hidden and monopoly mode is on.
            return Initialize(false, true, ConnectionString);
        }

        public virtual bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
        {
            // Reports failure unless a subclass supplies the real start-up.
            return false;
        }

        internal virtual object CreateObject(string key)
        {
            // With this default, each Create* method below passes null to Update.
            return null;
        }

        #endregion

        #region IAppBase Members

        public IAccount CreateAccount()
        {
            return (IAccount)new Account(this).Update(CreateObject("Account"));                		
        }

        public IBookkeepingTotals CreateBookkeepingTotals()
        {
			return (IBookkeepingTotals)new BookkeepingTotals(this).Update(CreateObject("BookkeepingTotals"));
		}
	
        public IEnum CreateEnum(string name)
        {
            return (IEnum)new Enum(this).Update(CreateObject(name));
        }
	
        public IOperation CreateOperation()
        {
            return (IOperation)new AccountingOperation(this).Update(CreateObject("Operation"));
	    }
	
        public IReference CreateReference()
        {
            return (IReference)new Reference(this).Update(CreateObject("Reference"));
        }
	
        public virtual IReference CreateReference(string name)
        {
            return null;
        }
	
        public ISubcontoKinds CreateSubcontoKinds()
        {
			return (ISubcontoKinds)new SubcontoKinds(this).Update(CreateObject("SubcontoKinds"));
		}

        public bool ExecuteBatch(string programm)
        {
            return (bool)InvokeMethod("ExecuteBatch", programm);
        }

        public DateTime MinDate()
        {
            // Calls the server's EvalExpr method directly rather than the virtual EvalExpr, so it
            // does not depend on an override. A result that is not a DateTime makes the cast throw
            // InvalidCastException.
            return (DateTime)InvokeMethod("EvalExpr", "Date(0)");
        }

        public DateTime EndOfCalculatedPeriodBT()
        {
            return (DateTime)InvokeMethod("EvalExpr", "EndOfCalculatedPeriodBT()");
        }

        public object GetEmptyValue()
        {
            return InvokeMethod("GetEmptyValue");
        }

        public object GetEmptyValue(object Obj)
        {
            return InvokeMethod("GetEmptyValue", Obj);
        }

        public object GetEmptyValue(string IdentifierObj)
        {
            return InvokeMethod("GetEmptyValue", IdentifierObj);
        }

        #endregion

        #region IDisposable Members

        public override void Dispose()
        {
            // Base disposal runs first, so the log line follows the release.
            base.Dispose();
            m_Log.Info("Dispose Server 1C");
        }

        #endregion

        #region IServer1C Members

        public virtual IMetadata CreateMetadata()
        {
            return null;
        }
	
        public virtual object EvalExpr(string programm)
        {
            return null;
        }

        #endregion
    }
}
