/*
 * Shared helpers for reading embedded resources, running JavaScript in an Internet Explorer
 * WebBrowser page, building per-action parameter keys and setting the session user agent through
 * urlmon.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace GALRIRIX.WBI.Base
{
    public sealed class Utils
    {
        /// <summary>
        /// Option code passed to UrlMkSetSessionOption by ChangeUserAgent.
        /// </summary>
        const int UAGENT_SET = 0x10000001;
        static Utils manager;
        [DllImport("urlmon.dll", CharSet = CharSet.Ansi)]
        private static extern
            int UrlMkSetSessionOption(int dwOption, string pBuffer, int dwBufferLength, int dwReserved);

        public static Utils Instance
        {
            get { return manager ?? new Utils(); }
        }
        private Utils()
        {
            manager = this;
        }

        public void ChangeUserAgent(string Agent)
        {
            try
            {
                UrlMkSetSessionOption(UAGENT_SET, Agent, Agent.Length, 0);
            }
            catch (DllNotFoundException)
            {
                // Without Internet Explorer's urlmon (outside Windows) the browser keeps its own agent.
            }
        }

  
        /// <summary>
        /// Reads the first resource whose name contains fileName, ignoring case, in
        /// GetManifestResourceNames order; returns an empty string when none matches.
        /// </summary>
        public string LoadFileFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            foreach (string str in Asmbly.GetManifestResourceNames())
            {
                if (str.ToLower().IndexOf(fileName.ToLower()) != -1)
                {
                    Stream strm = Asmbly.GetManifestResourceStream(str);
                    StreamReader readr = new StreamReader(strm);
                    return readr.ReadToEnd();
                }
            }
            return string.Empty;
        }
        /// <summary>
        /// Uses the same matching as above but returns the open stream for the caller to read and
        /// dispose, or null.
        /// </summary>
        public Stream GetFStreamFromAssmblyByFName(Assembly Asmbly, string fileName)
        {
            foreach (string str in Asmbly.GetManifestResourceNames())
                if (str.ToLower().IndexOf(fileName.ToLower()) != -1)
                    return Asmbly.GetManifestResourceStream(str);
            return null;
        }
        /// <summary>
        /// The script text is run first through the page's execScript so its functions exist
        /// globally, then funcName is called; a null document gives false.
        /// </summary>
        public object ExecScriptInPage(HtmlDocument doc, string script, string funcName, object[] funcArgs)
        {
            if (doc != (HtmlDocument)null)
            {
                doc.InvokeScript("execScript", new object[] { script, "JavaScript" });
                return doc.InvokeScript(funcName, funcArgs);
            }
            else return false;
        }

        /// <summary>
        /// Example: "login", "CheckLoadsCount" and "LoadCount" give
        /// "loginCheckLoadsCountLoadCount".
        /// </summary>
        public string GetFuncParamName(string actSysName, string FuncName, string paramName)
        {
            return actSysName + FuncName + paramName;
        }                          
    }
}
