/*
 * Base for site-specific controllers that load an ActionList from an embedded XML config and react
 * to page loads in a BrowserForm.
 */
using System;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Reflection;
using System.Runtime.InteropServices;

namespace GALRIRIX.WBI.Base
{
    [ComVisible(true)]
    public abstract class BaseActionController
    {
        public string ConfigName;      
        public ActionList AvelableActions;
        public ActionChain CurrentActionChain;
        public BrowserForm brwsrForm;

        public abstract string DefaultConfigName { get; }

        public abstract BrowserForm OpenFormWithAction(string readbleName);
        public abstract string assemblyName { get; }

        /// <summary>
        /// The config resource is found in the assembly named by assemblyName, by a
        /// case-insensitive substring match on ConfigName.
        /// </summary>
        public void InitController(string ConfigName)
        {
           AvelableActions = new XmlSerializer(typeof(ActionList)).Deserialize(Utils.Instance.GetFStreamFromAssmblyByFName
               (Assembly.Load(assemblyName), ConfigName)) as ActionList;
        }

        /// <summary>
        /// Call only after brwsrForm is set; each call adds another ExecuteJS subscription.
        /// </summary>
        public void InitController()
        {
            if (brwsrForm != null)
                brwsrForm.m_browser.DocumentCompleted += ExecuteJS;

        }
        public abstract void ExecuteJS(object sender, EventArgs e);
    }
}
