/*
 * Wraps a 1C document, mapping its properties and methods by name onto BaseObject's reflective
 * helpers. The Operation wrapper is cached and rebound on each read, while CurrentDocument builds
 * a new child Document on every call. Flag results pass through TypesUtils.DoubleToBool.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for Document.
	/// </summary>
	public class Document : BaseObject, IDocument
	{
        /// <summary>
        /// Created on the first Operation read and reused afterwards, rebound to the current
        /// property each time.
        /// </summary>
        private global::Accounting.AccountingOperation m_Operation;
        public Document(object parent) : base (parent)
		{
		}


		#region IDocument Members

		public string DocNum 
		{
			get{return (string)GetProperty("DocNum");}
			set{SetProperty("DocNum", value);}
		}

		public DateTime DocDate 
		{
			get{return (DateTime)GetProperty("DocDate");}
			// The getter unboxes the result, so the property must come back as a DateTime or the
			// cast throws.
			set{SetProperty("DocDate", value);}
		}

		public IOperation Operation
		{
			get
			{
                if(m_Operation == null) m_Operation = new global::Accounting.AccountingOperation( this );
				return (IOperation)m_Operation.Update(GetProperty("Operation"));
			}
		}

		public string Kind()
		{
			return (string)InvokeMethod( "Kind" );
		}

		public string KindPresent()
		{
			return (string)InvokeMethod( "KindPresent" );
		}

		public bool IsTransacted()
		{
			return TypesUtils.DoubleToBool( InvokeMethod( "IsTransacted" ) );
		}

		public IDocument CurrentDocument()
		{
			// Each call adds a new Document child, a separate wrapper around whatever object 1C
			// returns.
			return (IDocument)new GALRIRIX.Interop.Application1C.Objects.Document( this ).Update( InvokeMethod( "CurrentDocument" ) );
		}

		public double Total(string NameAttrib)
		{
			return (double)InvokeMethod( "Total", NameAttrib );
		}

		public bool FindDocument(IDocument Document)
		{
			// Passes the raw value of the given wrapper; Document must be a BaseObject.
			return TypesUtils.DoubleToBool( InvokeMethod( "FindDocument", ( (BaseObject)Document ).Value ) );
		}

		public bool FindByNum(string Number, DateTime Date)
		{
			// Searches by number and date through the FindByNum method.
			return TypesUtils.DoubleToBool( InvokeMethod( "FindByNum", Number, Date ) );
		}

		public object GetAttrib(string Name)
		{
			return InvokeMethod( "GetAttrib", Name );
		}

		public void SetAttrib(string Name, object Value)
		{
			InvokeMethod( "SetAttrib", Name, Value );
		}

		public bool SelectLines()
		{
			return TypesUtils.DoubleToBool( InvokeMethod( "SelectLines" ) );
		}

		public bool GetLine()
		{
			return TypesUtils.DoubleToBool( InvokeMethod( "GetLine" ) );
		}


        #endregion
    }
}
