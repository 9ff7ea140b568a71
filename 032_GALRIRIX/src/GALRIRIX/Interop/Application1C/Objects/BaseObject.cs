/*
 * Wraps a late-bound object from the 1C application and links wrappers into a tree that controls
 * disposal. A wrapper is created against a parent, which records it in its objects list. Update
 * then stores the live object and its runtime type, after which InvokeMethod, GetProperty and
 * SetProperty call members on it by name through reflection. Disposing a wrapper first disposes
 * its children from a copy of the list, releases the held value if it is a COM object, removes
 * itself from its parent and raises Disposed. GetChild finds a child by its local name, so callers
 * can reuse a wrapper instead of creating a new one.
 */
using System;
using System.Collections;

using System.Windows.Forms;
using GALRIRIX.Interop.Application1C.Interfaces;
using System.Reflection;
using System.Runtime.InteropServices;

namespace GALRIRIX.Interop.Application1C.Objects
{
	/// <summary>
	/// Summary description for BaseObject.
	/// </summary>
	public class BaseObject : IBaseObject, IUpdate, System.IDisposable
	{
        /// <summary>
        /// Owning wrapper; null for a root, in which case dispose skips the step that detaches it
        /// from a parent.
        /// </summary>
        protected BaseObject m_Parent;

        /// <summary>
        /// Runtime type of m_Value, set by Update; the reflective helpers throw while it or m_Value
        /// is null.
        /// </summary>
        protected System.Type m_Type;

        protected object m_Value;

        public System.Type Type
        {
            get { return m_Type; }
        }

        public object Value
        {
            get { return m_Value; }
        }

        protected string _localName = string.Empty;

        /// <summary>
        /// Child wrappers registered by their constructors through AddObject; they are disposed
        /// together with this object.
        /// </summary>
        protected ArrayList objects = new ArrayList();

        public event System.EventHandler Disposed;

        /// <summary>
        /// Becomes true after the first full dispose. Both public Dispose entry points pass its
        /// negation, so a second call reaches Dispose(false) and returns at once.
        /// </summary>
        private bool DisposeFalse = false;

        protected log4net.ILog m_Log = log4net.LogManager.GetLogger("Interop.1C");
        /// <summary>
        /// A null parent makes a root wrapper; any other parent must be a BaseObject or the cast
        /// throws InvalidCastException.
        /// </summary>
        public BaseObject( object parent )
		{
			if(parent==null)return;
			m_Parent = (BaseObject)parent;
			m_Parent.AddObject(this);
		}


        public BaseObject( string localName, object parent )
            :this ( parent )
        {
            _localName = localName;
        }


        public string LocalName
        {
            get { return _localName; }
        }


		#region IDisposable Members

	void System.IDisposable.Dispose()
	{
        Dispose(!DisposeFalse);
	}

    public virtual void Dispose()
    {
        Dispose( !DisposeFalse );
    }

    public void Dispose( bool disposing )
    {
        // Repeat calls from Dispose() arrive here with false and stop before touching children,
        // the value or the parent.
        if(!disposing)return;
            InternalDispose();
            // Only a real COM object is released; a plain managed value stored through Update is
            // left to the collector.
            if(m_Value!=null && Marshal.IsComObject(m_Value))
            {
                Marshal.ReleaseComObject (m_Value);
                System.GC.Collect();
                System.GC.SuppressFinalize (this);
            }
            
            // Detaching here means the parent's later InternalDispose will not dispose this
            // wrapper a second time.
            if(m_Parent!=null)
                m_Parent.objects.Remove(this);

            DisposeFalse = true;
            // OnDisposed
            OnDisposed();
    }

    public void InternalDispose()
    {
        // Iterates over a copy because each child's Dispose removes that child from this list,
        // which would break enumeration of the live list.
        ArrayList list = new ArrayList( objects );
        foreach (IBaseObject io in list)
        {
            io.Dispose();
        }
        objects.Clear();
    }


    public void DisposeObject( object obj )
    {
        // Removes first, then disposes; obj must be a BaseObject, or the as-cast yields null and
        // the call throws NullReferenceException.
        objects.Remove(obj);
        (obj as BaseObject).Dispose();
    }

		#endregion

        /// <summary>
        /// Обновляет объект в случае если он создавался с помощью конструктора по умолчанию
        /// или если ему присваивалось некое новое значение
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        public object Update(object obj)
        {
            // Returns the wrapper rather than the value, so callers can cast the result to the
            // wrapper's interface in one expression; obj must not be null because GetType is
            // called on it.
            m_Value = obj;
            m_Value = obj;
            m_Type = obj.GetType ();
            return this;
        }

        public object InvokeMethod(string key, params object[] args)
        {
            // InvokeMethod, GetProperty and SetProperty share this precondition: Update or
            // CreateInstance must already have stored a value and type.
            if(m_Type==null || m_Value==null)
            {
                m_Log.Error("NullReferenceException", new NullReferenceException("NullReferenceException"));
                throw new NullReferenceException("NullReferenceException");
            }
            // Invoke Method
            return m_Type.InvokeMember(key,BindingFlags.InvokeMethod,null,m_Value,args);
        }
		#region LoadProperty
        public object GetProperty( string key )
        {
            if(m_Type==null || m_Value==null)
            {
                m_Log.Error("NullReferenceException", new NullReferenceException("NullReferenceException"));
                throw new NullReferenceException("NullReferenceException");
            }
            // Get Property
            return m_Type.InvokeMember( key, BindingFlags.GetProperty, null, m_Value, new object[]{});
        }

        protected void SetProperty ( string key, object value )
        {
            if(m_Type==null || m_Value==null)
            {
                m_Log.Error("NullReferenceException", new NullReferenceException("NullReferenceException"));
                throw new NullReferenceException("NullReferenceException");
            }
            // Set Property
            m_Type.InvokeMember( key, BindingFlags.SetProperty, null, m_Value, new object[]{ value} );
        }

        protected void CreateInstance()
        {
            try
            {
                // m_Type must be set before this call; any failure, including a null type, becomes
                // an ApplicationException whose message tells the user to check the 1C
                // installation.
                m_Value = Activator.CreateInstance( m_Type );
            }
            catch
            {
                throw new System.ApplicationException( "Не удалось создать объект 1C.Предприятие.\r\nПроверьте что программа 1С.Предприятие корректно установлена на данной машине." );
            }
        }
		#endregion

		#region Public Methods


        public void AddObject( object obj )
        {
            // Registering the same object again is ignored, so each child appears in the list at
            // most once.
            if(!objects.Contains( obj ))
            {
                objects.Add( obj );
            }
        }

		#endregion

        /// <summary>
        /// При методах вызова события Dispose внешним обьектам
        /// при этом обьект не удаляеться из памяти 
        /// и является доступным для дальнейшей работы
        /// </summary>
        protected virtual void OnDisposed()
        {
            m_Log.Debug("1C App Disposed " + GetType().FullName);
            if(Disposed != null)
                Disposed(this, EventArgs.Empty);
        }

        /// <summary>
        /// Passes false, so the finalizer only returns and
        /// never touches the COM object.
        /// </summary>
        ~BaseObject()
        {
            Dispose(false);
        }


        public object GetChild( string childLocalName )
        {
            foreach (object o in objects)
            {
                // Entries that are not BaseObject are skipped; the first match in registration
                // order is returned, or null if there is none.
                if(typeof(BaseObject).IsAssignableFrom(o.GetType()) && ((BaseObject)o).LocalName == childLocalName)
                    return o;
            }
            return null;
        }
    }
}
