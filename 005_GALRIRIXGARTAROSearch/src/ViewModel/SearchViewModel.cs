using System.Collections.Generic;
using System.ComponentModel;

namespace GALRIRIX.GARTARO.Search.ViewModel
{
    /// <summary>
    /// State of the search box: each change of its text is queued on the full-text searcher, and
    /// the groups found are published in Results once a search ends.
    /// </summary>
    public class SearchViewModel : INotifyPropertyChanged
    {
        private readonly FullTextSearcher searcher;
        private readonly SearchResultGroup group;
        private List<SearchGroup> results = new List<SearchGroup>();

        public event PropertyChangedEventHandler PropertyChanged;

        public SearchViewModel(SettingsSearch settings, SearchResultGroup group)
        {
            this.group = group;
            searcher = new FullTextSearcher(settings.DirFM, settings.DirIndex);
            searcher.EndSearch += (sender, e) => Results = searcher.Result;
        }

        public List<SearchGroup> Results
        {
            get { return results; }
            private set
            {
                results = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new PropertyChangedEventArgs("Results"));
            }
        }

        public void Search(string text)
        {
            searcher.Enqueue(new SearchArgs(text, group));
            if (!searcher.IsBusy)
                searcher.RunWorkerAsync();
        }
    }
}
