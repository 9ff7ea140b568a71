using System.Windows;
using System.Windows.Controls;
using System.ComponentModel;
using log4net;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Базовый класс для элементов результата поиска
    /// </summary>
    public class SearchResultBase : INotifyPropertyChanged
    {
        #region Поля
        /// <summary>
        /// Заголовок
        /// </summary> 
        private string _Title;

        /// <summary>
        /// Raised on the calling thread. WPF bindings rely on it to refresh the title, tooltip and
        /// existence flag.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged ;
        /// <summary>
        /// Подсказка
        /// </summary>
        private string _ToolTip = string.Empty; 
        /// <summary>
        /// Признак - элемент существует
        /// </summary>
        private bool _IsExist = true;
        /// <summary>
        /// Score результата
        /// </summary>
        private float _score;
        #endregion
       
        #region Свойства

        /// <summary>
        /// Score результата
        /// </summary>
        public float Score
        {
            get { return this._score; }
            protected set { this._score = value; }
        }

        /// <summary>
        /// Заголовок
        /// </summary>
        public string Title
        {
            get { return this._Title; }
            set
            {
                this._Title = value;
                OnPropertyChanged("Title");
            }
        }

        /// <summary>
        /// Подсказка
        /// </summary>
        public string ToolTip
        {
            get { return this._ToolTip; }
            protected set
            {
                this._ToolTip = value;
                OnPropertyChanged("ToolTip");
            }
        }

        /// <summary>
        /// Признак - элемент существует
        /// </summary>
        public bool IsExist
        {
            get { return this._IsExist; }
            set
            {
                this._IsExist = value;
                OnPropertyChanged("IsExist");
            }
        }
        
        #endregion

        #region Методы

        /// <summary>
        /// поднятие события - изменение данных
        /// </summary>
        /// <param name="name">Имя поля в котором изменились данные</param>
        protected void OnPropertyChanged(string name)
        {
            // The null check avoids a NullReferenceException when nobody has subscribed.
            if (PropertyChanged != null)
                this.PropertyChanged(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="title">Заголовок</param>
        public SearchResultBase(string title)
            : this(title, 0f)
        {}

        /// <summary>
        /// конструктор
        /// </summary>
        /// <param name="title">Заголовок</param>
        /// <param name="score">Score результата</param>
        public SearchResultBase(string title, float score)
        {
            this.Title = title;
            this.Score = score;
            // Starts as true, so an item counts as existing until the caller marks it otherwise.
            this.IsExist = true;
        }

        /// <summary>
        /// Запрос подсказки
        /// </summary>
        public virtual void CreateToolTip(){}

        protected static ILog _log = LogManager.GetLogger(typeof(SearchResultBase));

        #endregion
    }
}
