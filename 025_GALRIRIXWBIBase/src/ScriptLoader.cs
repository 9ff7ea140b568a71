/*
 * Loads action scripts as text from the embedded resources of a chosen assembly. Instance creates
 * the shared loader on the first call; on later calls it may load the named assembly into the
 * existing loader.
 */
using System;
using System.Reflection;

namespace GALRIRIX.WBI.Base
{
    public sealed class ScriptLoader
    {
        private static ScriptLoader manager;

        Assembly assmly;
        public static Delegate Func;

        public static ScriptLoader Instance(string assemblyName)
        {
            if (manager != null)
            {
                if (!object.Equals(manager.assmly.GetName(), assemblyName))
                {
                    manager.assmly = Assembly.Load(assemblyName);
                    return manager;
                }
            }
            else
            {
                return new ScriptLoader(assemblyName);
            }
            return null;
        }

        private ScriptLoader(string assemblyName)
        {
            assmly = Assembly.Load(assemblyName);
            manager = this;
        }
        private ScriptLoader() { }

        /// <summary>
        /// Suffixes choose the resource: for action "Login", ProcessScript looks for "Login_p" and
        /// CheckScript looks for "Login_chk". Matching is a case-insensitive substring test, so
        /// EmptyType with "Login" can also hit a "Login_p" resource if it is listed first.
        /// </summary>
        public string LoadScriptByType(ScriptTypes type, string actionName)
        {
            switch (type)
            {
                case ScriptTypes.ProcessScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(assmly, actionName + "_p");
                case ScriptTypes.CheckScript:
                    return Utils.Instance.LoadFileFromAssmblyByFName(assmly, actionName + "_chk");
                case ScriptTypes.EmptyType:
                    return Utils.Instance.LoadFileFromAssmblyByFName(assmly, actionName);
                default: return string.Empty;
            }
        }
        public string LoadScriptByName(string ScriptName)
        {
            return Utils.Instance.LoadFileFromAssmblyByFName(assmly, ScriptName);
        }
    }
}
