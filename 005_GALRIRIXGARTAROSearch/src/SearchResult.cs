/*
 * Represents one file or folder found by the file search, holding its storage-relative path, the
 * absolute path built from the storage root, and the group and score of its DocumentBase hit. The
 * FileSearcher and the hit are kept so that CreateToolTip can ask for a highlighted title and
 * highlighted content only when a tooltip is requested. Icons are looked up by file extension and
 * shared through a static table across all instances.
 */
using GALRIRIX.GARTARO.Data;
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using GALRIRIX.GARTARO.UIBase;
using System.Collections;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Информация о результате поиска файлового объекта
    /// </summary>
    public class SearchResult : SearchResultBase
    {
        #region Поля

        /// <summary>
        /// Путь файла относительно корневого каталога хранилища
        /// </summary>
        private string _path;
        /// <summary>
        /// Иконка
        /// </summary>
        private ImageSource _icon;

        /// <summary>
        /// Shared by all instances and keyed by extension, so the first icon loaded for ".pdf" is
        /// reused for every later ".pdf" result.
        /// </summary>
        protected static Hashtable Icons = new Hashtable();

        protected string _dir_fm;
        protected FileSearcher _search;
        protected DocumentBase _doc;
        private SearchResultGroup _group;
        private string _searchTitle;
        private string _searchContent;
        private string _fullPath;
        #endregion

        #region Свойства

        /// <summary>
        /// Тип результата поиска
        /// </summary>
        public SearchResultGroup Group
        {
            get { return this._group; }
            set { this._group = value; }
        }

        /// <summary>
        /// Найденный в пути заголовок
        /// </summary>
        public string SearchTitle
        {
            get { return this._searchTitle; }
            protected set { this._searchTitle = value; }
        }

        /// <summary>
        /// Контент найденный в файле
        /// </summary>
        public string SearchContent
        {
            get { return this._searchContent; }
            protected set { this._searchContent = value; }
        }

        /// <summary>
        /// Полный путь к файлу
        /// </summary>
        public string FullPath
        {
            get { return this._fullPath; }
            protected set { this._fullPath = value; }
        }

        /// <summary>
        /// Путь файла относительно корневого каталога хранилища
        /// </summary>
        public string Path
        {
            get { return this._path; }
            set
            {
                this._path = value;
                this.OnPropertyChanged("Path");
                OnPropertyChanged("FullPath");
            }
        }
        /// <summary>
        /// Иконка
        /// </summary>
        public ImageSource Icon
        {
            get
            {
                return this.GetIcon();
            }
        }

        /// <summary>
        /// Путь файла с подсвеченным заголовком
        /// </summary>
        public string PathHighlight
        {
            get
            {
                // Replaces every occurrence of the title in the path with the highlighted title;
                // until CreateToolTip has set SearchTitle the replacement is null, and the title
                // text is simply removed from the path.
                return Path.Replace(Title, SearchTitle);
            }
        }

        #endregion

        #region Конструктор

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="search">Анализатор</param>
        /// <param name="doc">Результат поиска файла</param>
        public SearchResult(FileSearcher Search, DocumentBase doc, string dir_fm)
            :
            base(string.Empty, doc.Score)
        {
            this._search = Search;
            this._doc = doc;
            this._dir_fm = dir_fm;
            this.Title = doc.Name;
            this.Path = doc.Path;
            this.Group = doc.Group;
            // FullPath is computed last because GetFullPath reads _path, which the Path setter has
            // just filled.
            this.FullPath = GetFullPath();
        }

        #endregion

        #region Методы

        /// <summary>
        /// Запрос подсказки
        /// </summary>
        public override void CreateToolTip()
        {
            try
            {
                // A result marked as no longer existing gets a fixed notice, and the searcher is
                // not called.
                if (!this.IsExist)
                    this.ToolTip = "Файл или папка были удалены из файлового хранилища";
                else
                {
                    this.SearchTitle = this._search.HighlightTitle(this._doc);
                    // Content is highlighted only for groups that DirectoryIndex.GetIsFile treats
                    // as files; for other groups SearchContent keeps whatever value it already
                    // had.
                    if (DirectoryIndex.GetIsFile(this._doc.Group))
                        this.SearchContent = this._search.HighlightContent(this._doc);
                    // The highlighted path alone when there is no content, the path plus the found
                    // content on a second line when both exist, and the plain title when the
                    // highlighted path is empty.
                    if (!string.IsNullOrEmpty(this.PathHighlight) && string.IsNullOrEmpty(this.SearchContent))
                        this.ToolTip = string.Format("<I>Путь:</I> {0}", this.PathHighlight);
                    else if (!string.IsNullOrEmpty(this.PathHighlight) && !string.IsNullOrEmpty(this.SearchContent))
                        this.ToolTip = string.Format("<I>Путь:</I> {0}{1}<I>Найдено:</I> {2}", this.PathHighlight, Environment.NewLine, this.SearchContent);
                    else
                        this.ToolTip = this.Title;
                }
            }
            catch (Exception ex)
            {
                // A failure is only logged and leaves the previous tooltip in place.
                _log.Error(ex);
            }
        }

        /// <summary>
        /// Загрузка полного пути клиента
        /// </summary>
        protected string GetFullPath()
        {
            try
            {
                // The root and the relative path are joined with a backslash and normalised; root
                // C:\store and path docs\a.txt give C:\store\docs\a.txt. Only PathTooLongException
                // becomes an empty string, and other exceptions reach the constructor.
                return System.IO.Path.GetFullPath(string.Format("{0}\\{1}", _dir_fm, this._path));
            }
            catch (PathTooLongException)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Загрузка иконки файла
        /// </summary>
        protected ImageSource GetIcon()
        {
            if (this._icon == null)
                this._icon = LoadIcon();
            return this._icon;
        }

        /// <summary>
        /// Загрузка иконки файла
        /// </summary>
        protected ImageSource LoadIcon()
        {
            try
            {
                // A path with no extension gives the empty string, so all such results share one
                // cached icon.
                string extension = System.IO.Path.GetExtension(this.FullPath);
                if (!Icons.Contains(extension))
                {
                    ImageSource img = Utils.GetFileIcon(this.FullPath);
                    // Null images are not cached, so a later result with the same extension tries
                    // the load again.
                    if (img != null)
                        Icons.Add(extension, img);
                }
                if (Icons.Contains(extension))
                    return Icons[extension] as ImageSource;
            }
            catch (Exception ex)
            {
                _log.Error(ex);
            }
            return null;
        }
        #endregion
    }

}
