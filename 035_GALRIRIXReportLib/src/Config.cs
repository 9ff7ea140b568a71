/*
 * Keeps the library's settings for the whole process in one instance, reached through TheInstance,
 * which stores every setting in a single Hashtable under short string keys. Each property reads or
 * writes its key directly. A string setting that was never set reads as null. The constructor sets
 * both flags to false so their getters, which unbox a bool, do not fail on first use.
 */
using System.Collections;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for Config.
	/// </summary>
	public sealed class Config {
	//==============================
		public static readonly Config TheInstance = new Config();
		internal static log4net.ILog Log = log4net.LogManager.GetLogger("ReportLib");

		public string TmpDir {
			get { return (string)Hash["tmp"]; }
			set { Hash["tmp"] = value; }
		}
		
		public bool SilenceMode {
			get { return (bool)Hash[SilenceEntry]; }
			set { Hash[SilenceEntry] = value; }
		}
		
		public bool SkeletonMode {
			get { return (bool)Hash[SkeletonEntry]; }
			set { Hash[SkeletonEntry] = value; }
		}

		public string TplDir {
			get { return (string)Hash[TplEntry]; }
			set { Hash[TplEntry] = value; }
		}

		public string TplCustomDir {
			// Falls back to the main template directory until a custom one has been set. Setting
			// it to null still counts as set, because the key then exists and ContainsKey is true.
			get {	return Hash.ContainsKey(TplCustomEntry)? (string)Hash[TplCustomEntry]:(string)Hash[TplEntry]; }
			set { Hash[TplCustomEntry] = value; }
		}
		
		public string AppPrefix {
			get { return (string)Hash[AppEntry]; }
			set { Hash[AppEntry] = value; }
		}

		private const string TmpEntry = "tmp";
		private const string TplEntry = "tpl";
		private const string TplCustomEntry = "tpl/custom";
		private const string SilenceEntry = "silence";
		private const string SkeletonEntry = "skeleton"; // режим вывода xml-скелетов документов (для отладки без использования Debug.Write)
		private const string AppEntry = "app";

		Hashtable Hash;
		
		private Config() {
			Hash = new Hashtable();
			this.SilenceMode = false;
			this.SkeletonMode = false;
		}
	}
}
