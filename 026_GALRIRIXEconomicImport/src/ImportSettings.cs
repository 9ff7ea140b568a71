/*
 * Holds the options of the import wizard as plain properties with no logic of their own. Home and
 * Checker use the same interface types that HomeWriter takes for its target home and its item
 * checker. Except for the few defaults set in the constructor, each value keeps its type default
 * until the caller sets it.
 */
namespace GALRIRIX.Economic.Import
{
    public class ImportSettings : IImportSettings
    {
        bool _NotShowOptUpdateContragents = false;
        public bool NotShowOptUpdateContragents
        {
            get { return _NotShowOptUpdateContragents; }
            set { _NotShowOptUpdateContragents = value; }
        }
        bool _ShowMerger = false;
        public bool ShowMerger
        {
            get { return _ShowMerger; }
            set { _ShowMerger = value; }
        }
        IHomeBase _Home;
        public IHomeBase Home
        {
            get { return _Home; }
            set { _Home = value; }
        }
        IChecker _Checker;
        public IChecker Checker
        {
            get { return _Checker; }
            set { _Checker = value; }
        }
        ISelectPanelItem _SelectPanelItem;
        public ISelectPanelItem SelectPanelItem
        {
            get
            {
                return _SelectPanelItem;
            }
            set
            {
                _SelectPanelItem = value;
            }
        }
        string _PathToDirectoryWithRecentSettings;
        public string PathToDirectoryWithRecentSettings
        {
            get
            {
                return _PathToDirectoryWithRecentSettings;
            }
            set
            {
                _PathToDirectoryWithRecentSettings = value;
            }
        }
        string _TitleWizard;
        public string TitleWizard
        {
            get
            {
                return _TitleWizard;
            }
            set
            {
                _TitleWizard = value;
            }
        }
        string _SourceFile;
        public string SourceFile
        {
            get
            {
                return _SourceFile;
            }
            set
            {
                _SourceFile = value;
            }
        }
        string _TextLinkHelp;
        public string TextLinkHelp
        {
            get
            {
                return _TextLinkHelp;
            }
            set
            {
                _TextLinkHelp = value;
            }
        }
        string _CmdLinkHelp;
        public string CmdLinkHelp
        {
            get
            {
                return _CmdLinkHelp;
            }
            set
            {
                _CmdLinkHelp = value;
            }
        }
        string _CmdButtonHelp;
        public string CmdButtonHelp
        {
            get
            {
                return _CmdButtonHelp;
            }
            set
            {
                _CmdButtonHelp = value;
            }
        }
        bool _IsButtonHelpVisible;
        public bool IsButtonHelpVisible
        {
            get
            {
                return _IsButtonHelpVisible;
            }
            set
            {
                _IsButtonHelpVisible = value;
            }
        }
        /// <summary>
        /// Defaults: the title is set to "Data import wizard" in Russian, the help button is shown,
        /// and SourceFile is empty rather than null. NotShowOptUpdateContragents and ShowMerger
        /// stay false, and every other reference and string stays null until it is assigned.
        /// </summary>
        public ImportSettings()
            : base()
        {
            TitleWizard = "Мастер импорта данных";
            IsButtonHelpVisible = true;
            SourceFile = string.Empty;
        }
    }
}
