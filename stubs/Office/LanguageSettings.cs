// Stand-in for Office's LanguageSettings and MsoAppLanguageID (office.dll, Microsoft.Office.Core):
// the language ids are those of this machine's culture.
using System.Globalization;

namespace Microsoft.Office.Core
{
	public enum MsoAppLanguageID { msoLanguageIDInstall = 1, msoLanguageIDUI = 2, msoLanguageIDHelp = 3, msoLanguageIDExeMode = 4, msoLanguageIDUIPrevious = 5 }

	public class LanguageSettings
	{
		private static int Lcid(MsoAppLanguageID id)
		{
			return id == MsoAppLanguageID.msoLanguageIDInstall ? CultureInfo.InstalledUICulture.LCID : CultureInfo.CurrentUICulture.LCID;
		}
		/// <summary>Word's indexed property LanguageID, as Visual Basic calls it.</summary>
		public int LanguageID(MsoAppLanguageID id) { return Lcid(id); }
		/// <summary>The same property as C# calls an interop's indexed property.</summary>
		public int get_LanguageID(MsoAppLanguageID id) { return Lcid(id); }
	}
}
