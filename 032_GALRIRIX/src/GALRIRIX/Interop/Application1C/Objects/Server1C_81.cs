using System;
using System.Runtime.InteropServices;
using System.Reflection;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
    /// <summary>
    /// Connection through the COM connector. Initialize replaces the connector in m_Value with the
    /// connection object that Connect returns.
    /// </summary>
    public class Server1C_8 : Server1CBase
    {
        public Server1C_8() : base("v8.COMConnector")
        {
        }

        internal Server1C_8(string COMstr) : base(COMstr)
        {
        }

        public override bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
        {
            // Keeps the connector because m_Value is overwritten next; the reference is needed to
            // release the connector on failure.
            object connector = m_Value;
            // ConnectionString is passed unchanged; ShowSplash and Monopoly have no effect for
            // this connector.
            m_Value = InvokeMethod("Connect", ConnectionString);

            if (m_Value == null)
            {
                if (connector != null)
                    Marshal.ReleaseComObject(connector);
                System.GC.Collect();
                System.GC.SuppressFinalize(this);
            }

            // Success means Connect returned an object. On success the connector is not released
            // here.
            return m_Value != null;
        }

        /// <summary>
        /// These are the property names the connection exposes, so they must stay in Russian.
        /// </summary>
        public const string APP1C_META_DATA = "Метаданные";
        public const string APP1C_CATALOGS = "Справочники";
        public const string APP1C_COLUMS = "Реквизиты";

        public override IMetadata CreateMetadata()
	    {
            // The child cached by name is reused, so the server property is only read on the first
            // call.
            Metadata mtd = GetChild(APP1C_META_DATA) as Metadata;
            if (mtd == null)
            {
                mtd = new Metadata(APP1C_META_DATA, this);
                mtd.Update(GetProperty(APP1C_META_DATA));
            }
		    return mtd as IMetadata;
	    }

        private CatalogCollection GetRefCat()
        {
            // Same caching for the catalog collection, so every reference lookup shares one
            // collection.
            CatalogCollection cat = GetChild(APP1C_CATALOGS) as CatalogCollection;
            if (cat == null)
            {
                cat = new CatalogCollection(APP1C_CATALOGS, this);
                cat.Update(GetProperty(APP1C_CATALOGS));
            }
            return cat;
        }

        public override IReference CreateReference(string name)
	    {
		    // name must be a catalog known to the server, because it is read as a property of the
		    // catalog collection.
		    return (IReference)new Reference80(name, this).Update(GetRefCat().GetProperty(name));
	    }

        public IReference CreateReference(string name, bool queried)
        {
            if (queried)
            {
                return (IReference)new QueriedReference(name, this).Update(GetRefCat().GetProperty(name));
            }
            else
            {
                return CreateReference(name);
            }
        }

        internal override object CreateObject(string key)
        {
            // Invoked through the type resolved from the connector's ProgID, but against m_Value,
            // which after Initialize holds the connection object. Late binding resolves the call
            // by name on that object.
            return m_Type.InvokeMember("NewObject", BindingFlags.InvokeMethod, null, m_Value, new object[] { key }) ;
        }

        /// <summary>
        /// Получает значение фиксированного свойства в заданном объекте COM-сервера.
        /// </summary>
        /// <param name="target">
        /// экземпляр объекта, с которым связан член.
        /// </param>
        /// <param name="memberName">
        /// имя фиксированного свойства.
        /// </param>
        /// <returns>
        /// Значение фиксированного свойства.
        /// </returns>
        public static object GetPropertyForObject(object target, string memberName)
        {
            return InvokeHelper(target, memberName, BindingFlags.GetProperty, new object[0]);
        }

        /// <summary>
        /// Вызывает указанный метод заданного COM-сервера.
        /// </summary>
        /// <param name="target">
        /// Целевой объект, метод который вызывается
        /// </param>
        /// <param name="memberName">
        /// Имя выполняемого метода.
        /// </param>
        /// <returns>
        /// Результат вызова метода.
        /// </returns>
        /// <remarks>
        /// Сокращение вызова метода InvokeMethodForObject(target, memberName, new Object[] {}).
        /// </remarks>
        public static object InvokeMethodForObject(object target, string memberName)
        {
            return InvokeMethodForObject(target, memberName, new object[0]);
        }

        /// <summary>
        /// Вызывает указанный метод заданного COM-сервера.
        /// </summary>
        /// <param name="target">
        /// Целевой объект, метод который вызывается
        /// </param>
        /// <param name="memberName">
        /// Имя выполняемого метода.
        /// </param>
        /// <param name="args">
        /// Аргументы для выполняемого метода.
        /// </param>
        /// <returns>
        /// Результат вызова метода.
        /// </returns>
        public static object InvokeMethodForObject(object target, string memberName, params object[] args)
        {
            return InvokeHelper(target, memberName, BindingFlags.InvokeMethod, args);
        }

        private static object InvokeHelper(object target, string memberName, BindingFlags bindingFlags, params Object[] args)
        {
            // Reflection on the runtime type of target; for COM objects this dispatches by name. A
            // null target throws before any call is made.
            return target.GetType().InvokeMember(memberName, bindingFlags, null, target, args);
        }

        /// <summary>
        /// Задает значение фиксированного свойства в заданном объекте COM-сервера.
        /// </summary>
        /// <param name="target">
        /// Целевой объект, фиксированное свойства которой устанавливается.
        /// </param>
        /// <param name="memberName">
        /// имя фиксированного свойства.
        /// </param>
        /// <param name="args">
        /// параметры свойства, которые будут доступны.
        /// </param>
        /// <returns>
        /// Результат установки свойства.
        /// </returns>
        public static object SetPropertyForObject(object target, string memberName, params object[] args)
        {
            return target.GetType().InvokeMember(memberName, BindingFlags.SetProperty, null, target, args);
        }
    }

    //	Поддержка 8.1
    public class Server1C_81	: Server1C_8 
	{
		/// <summary>
		/// Same behaviour as Server1C_8; only the ProgID differs.
		/// </summary>
		public Server1C_81() : base("v81.COMConnector") {}
	}
}
