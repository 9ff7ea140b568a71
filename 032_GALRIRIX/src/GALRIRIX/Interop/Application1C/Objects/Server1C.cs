/*
 * Drives a 1C 7.7 server created from the ProgID "v1centerprise.application". Initialize builds a
 * startup command line and calls the server's own Initialize. Metadata, expressions, objects and
 * references then come from late-bound calls on that same instance, and each result is wrapped
 * through Update.
 */
using System.Text;
using System.Runtime.InteropServices;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Objects
{
    public class Server1C : Server1CBase
    {
        protected Server1C(object parent) : base(parent)
	    {
        }

        public Server1C() : base("v1centerprise.application")
        {
        }

        public override bool Initialize(bool ShowSplash, bool Monopoly, string ConnectionString)
        {
            StringBuilder sb = new StringBuilder();
 
            if (ConnectionString != null && ConnectionString.Length > 0)
            {
                sb.Append(ConnectionString);
            }

            if (Monopoly)
                sb.Append("/m ");
            
            // For example, connection string /d"C:\Base" plus Monopoly gives /d"C:\Base" /m. The
            // third argument is empty to show the splash screen and "no_splash_show" to hide it.
            bool res = (bool)InvokeMethod("Initialize", RMTrade, sb.ToString(), ShowSplash ? "" : "no_splash_show");

            // On failure this wrapper's reference to the COM object is released.
            if (!res)
            {
                Marshal.ReleaseComObject(m_Value);
                System.GC.Collect();
                System.GC.SuppressFinalize(this);
            }
            return res;
        }
	
        public override IMetadata CreateMetadata()
        {
            return (IMetadata)new Metadata(this).Update(EvalExpr("metadata"));
        }
	
        public override object EvalExpr(string programm)
        {
            return InvokeMethod("EvalExpr", programm);
        }

        internal override object CreateObject(string key)
        {
            return InvokeMethod("CreateObject", key);
        }

        public override IReference CreateReference(string name)
        {
            return (IReference)new Reference(this).Update(CreateObject(name));
        }
    }
}
