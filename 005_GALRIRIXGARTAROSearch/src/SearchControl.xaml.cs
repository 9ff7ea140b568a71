/*
 * Code-behind for a search box whose parts live inside nested control templates: cbGroup's
 * template holds cbSearchResult, whose template holds the text box and a placeholder. The
 * constructor builds a SearchViewModel from the application settings for all groups and sets it as
 * DataContext. Text changes then raise ChangeSearch, which calls the view model's Search once the
 * control has loaded. Focus and text changes also keep the placeholder visibility and the checkbox
 * state in step with whether the box is empty.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Effects;
using System.Windows.Media.Animation;
using GALRIRIX.GARTARO.Common;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Interaction logic for SearchControl.xaml
    /// </summary>
    public partial class SearchControl : UserControl
    {
        public delegate void DelegateChangeSearch();

        public event DelegateChangeSearch ChangeSearch;

        private string TextSearch
        {
            get
            {
                // Yields an empty string until the template text box can be found.
                return (null == txtSearch) ? string.Empty : txtSearch.Text;
            }
        }

        private ViewModel.SearchViewModel MyState
        {
            get { return DataContext as ViewModel.SearchViewModel; }
        }

        #region -- Контролы --
        private CheckBox _cbSearchResult = null;
        /// <summary>
        /// Looked up lazily because template parts exist only once the template is applied. A null
        /// result is not cached, so later reads try again.
        /// </summary>
        public CheckBox cbSearchResult 
        { 
            get 
            { 
                if (null == _cbSearchResult)
                    _cbSearchResult = cbGroup.Template.FindName("cbSearchResult", cbGroup) as CheckBox;

                return _cbSearchResult; 
            } 
        }

        private TextBox _txtSearch = null;
        public TextBox txtSearch
        {
            get
            {
                // Depends on cbSearchResult and stays null until both templates are applied; every
                // caller checks for that.
                if (null == _txtSearch && null != cbSearchResult)
                    _txtSearch = cbSearchResult.Template.FindName("txtSearch", cbSearchResult) as TextBox;

                return _txtSearch;
            }
        }

        private TextBlock _txtDefault = null;
        public TextBlock txtDefault
        {
            get
            {
                if (null == _txtDefault && null != cbSearchResult)
                    _txtDefault = cbSearchResult.Template.FindName("txtDefault", cbSearchResult) as TextBlock;

                return _txtDefault;
            }
        }
        #endregion

        private bool isSelectedItem = false;

        public SearchControl()
        {
            InitializeComponent();
            
            Loaded += new RoutedEventHandler(SearchControl_Loaded);

            var set = new SettingsSearch();
            set.DirFM = Settings.Instance.AFMRoot;
            set.DirIndex = Settings.Instance.AFMIndex;

            DataContext = new ViewModel.SearchViewModel(set, SearchResultGroup.All);
        }

        // подписываемся на изменение строки поиска
        void SearchControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Because the handler is attached on Loaded, text changes before the control loads
            // raise no search.
            ChangeSearch += new DelegateChangeSearch(SearchControl_ChangeSearch);
        }

        // поиск
        void SearchControl_ChangeSearch()
        {
            // The first change after subscription only sets the flag and does not search; every
            // later change passes the current text to the view model.
            if (isSelectedItem) MyState.Search(TextSearch);
            isSelectedItem = true;
        }

        // Запрос на перемещение курсора ввода на управляющий элемент
        public bool SetFocus()
        {
            if (null != txtSearch)  
                return txtSearch.Focus();
            else
                return false;
        }

        public void SelectText()
        {
            if (null != txtSearch)
                txtSearch.SelectAll();
        }

        // при изменении текста в строке поиска
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            // The checkbox state is updated before the search is triggered.
            OnTextSearchChanged_Check();
            OnTextSearchChanged();
        }

        // вызов поиска по изменению строки поиска
        private void OnTextSearchChanged()
        {
            if (null != ChangeSearch) ChangeSearch();
        }

        // При получении фокуса строкой поиска
        private void TextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            OnTextSearchChanged_Check();
            OnTextSearchGotFocus(false);
        }

        // При потере фокуса строкой поиска
        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            OnTextSearchGotFocus(true);
        }

        // При Клике по кнопке "наподие поиск"
        private void txtDefault_TouchEnter(object sender, RoutedEventArgs e)
        {
            // Acts only while the placeholder is shown: it hides the placeholder and moves focus
            // into the text box.
            if (null != txtDefault && Visibility.Visible == txtDefault.Visibility)
            {
                OnTextSearchGotFocus(false);
                SetFocus();
            }
        }

        private void txtSearch_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            OnTextSearchChanged_Check();
        }

        // Выбор группы
        // При изменении текста в строке поиска
        private void OnTextSearchChanged_Check()
        {
            // Checked whenever the box holds text, unchecked when it is empty.
            if (null != cbSearchResult)
                cbSearchResult.IsChecked = TextSearch != string.Empty;
        }

        // При получении фокуса строкой поиска
        // При потере фокуса строкой поиска
        private void OnTextSearchGotFocus(bool isVisible)
        {
            // The placeholder shows only when focus is leaving and the box is empty; gaining focus
            // always hides it.
            if (null != txtDefault)
                txtDefault.Visibility = (isVisible && TextSearch == string.Empty) ? Visibility.Visible : Visibility.Collapsed;
        }

    }
}
