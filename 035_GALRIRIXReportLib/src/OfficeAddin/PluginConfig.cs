/*
 * Holds the add-in's names and type in one shared instance backed by a hashtable, so each getter
 * returns null until its setter has run. ProgId and OnAction are not stored but derived from
 * AddinName on every read.
 */
using System;
using System.Collections;
namespace GALRIRIX.ReportLib.OfficeAddin
{
	/// <summary>
	/// Summary description for PluginConfig.
	/// </summary>
	public sealed class PluginConfig
	{
		private const string APP_PREFIX = "app_prefix";
		private const string ADDIN_NAME = "addin_name";
		private const string BAR_KEY = "bar_key";
		private const string BAR_NAME = "bar_name";
		private const string BAR_TYPE = "bar_type";
		public static readonly PluginConfig TheInstance = new PluginConfig();

		private Hashtable table;

		private PluginConfig()
		{
			this.table = new Hashtable();
		}
		public string AppPrefix
		{
			get { return (string)table[APP_PREFIX]; }
			set { table[APP_PREFIX] = value; }
		}
		public string ProgId
		{
			// With AddinName "Foo" this gives "Foo.OfficeConnection", and OnAction then gives
			// "!<Foo.OfficeConnection>"; with AddinName unset it gives ".OfficeConnection".
			get { return AddinName + ".OfficeConnection"; }
		}

        /// <summary>
        /// Контролы, свойство OnAction которых = (string)"!<"+ProgID+">", получают уведомления о событиях OfficeConnection'a.
        /// </summary>
        public string OnAction
        {
            get { return "!<" + ProgId + ">"; }
        }

		public string AddinName
		{
			get { return (string)table[ADDIN_NAME]; }
			set { table[ADDIN_NAME] = value; }
		}

		public string BarName
		{
			get { return (string)table[BAR_NAME]; }
			set { table[BAR_NAME] = value; }
		}

		public string BarKey
		{
			get { return (string)table[BAR_KEY]; }
			set { table[BAR_KEY] = value; }
		}
		public Type AddinType
		{
			get { return (Type)table[BAR_TYPE]; }
			set { table[BAR_TYPE] = value; }

		}
	}
}
