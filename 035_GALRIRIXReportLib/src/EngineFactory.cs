/*
 * Maps engine keys to engine types in a single instance. The constructor registers the four
 * built-in Word and Excel engines. Produce creates a new engine by reflection on every call, so no
 * engine object is shared between documents.
 */
using System;
using System.Collections;

namespace GALRIRIX.ReportLib {
	/// <summary>
	/// Summary description for Factory.
	/// </summary>
	public sealed class EngineFactory: IEngineFactory {
	//===================================================
		
		public const string WORD_XSLT_ENGINE = "WORD_XSLT";
		public const string WORD_DOC_ENGINE = "WORD_DOC";
		public const string EXCEL_XSLT_ENGINE = "EXCEL_XSLT";
		public const string EXCEL_XLS_ENGINE = "EXCEL_XLS";
		
		public static readonly EngineFactory TheInstance = new EngineFactory();

		Hashtable _nameToConstructor;
		
		private EngineFactory() {
			_nameToConstructor = new Hashtable();
			Register(WORD_XSLT_ENGINE, typeof(GenerationEngineWordXslt));
			Register(WORD_DOC_ENGINE, typeof(GenerationEngineWordDoc));
			Register(EXCEL_XSLT_ENGINE, typeof(GenerationEngineExcelXslt));
			Register(EXCEL_XLS_ENGINE, typeof(GenerationEngineExcelXls));
		}
		
	//------
		public void Register(string key, Type engineType) {
			// Registering a key again replaces its earlier type.
			_nameToConstructor[key] = engineType;
		}

		public IGenerationEngine Produce(string key) {
			// A key that was never registered gives null from the Hashtable; it is logged and
			// thrown. A registered type needs a public parameterless constructor and must
			// implement IGenerationEngine.
			Type type = (Type)_nameToConstructor[key];
			if (type == null) {
				Config.Log.ErrorFormat(@"Request for non existing engine '{0}'", key);
				throw new ApplicationException(String.Format("Engine '{0}' not registered in factory", key));
			}
			return (IGenerationEngine)Activator.CreateInstance(type);
		}
	}
}
