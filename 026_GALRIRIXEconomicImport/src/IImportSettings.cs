/*
 * Holds the read-write options an import wizard runs with: the home and checker for items, panel
 * selection, the source file, the recent-settings directory, the title, and the help link and
 * button text and commands.
 */
namespace GALRIRIX.Economic.Import
{
	public interface IImportSettings
	{
		bool NotShowOptUpdateContragents { get; set; }
		bool ShowMerger { get; set; }
		IHomeBase Home { get; set; }
		IChecker Checker { get; set; }

		ISelectPanelItem SelectPanelItem { get; set; }

		string PathToDirectoryWithRecentSettings { get; set; }
		string TitleWizard { get; set; }
		string SourceFile { get; set; }
		bool IsButtonHelpVisible { get; set; }
		string TextLinkHelp { get; set; }
		string CmdLinkHelp { get; set; }
		string CmdButtonHelp { get; set; }
	}
}
