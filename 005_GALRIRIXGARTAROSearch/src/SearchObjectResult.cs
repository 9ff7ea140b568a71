/*
 * Represents one object found in the search index for display. It holds the object's type name and
 * id, exposes the id as a Guid, and lazily loads an icon chosen by the type's group. The icon file
 * comes from a static group-to-file map, and the loaded image is cached both in a per-instance
 * dictionary and in the icon field. The tooltip is just the title.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.UIBase;
using System.Drawing;

namespace GALRIRIX.GARTARO.Search
{
    /// <summary>
    /// Информация о результате поиска объекта
    /// </summary>
    public class SearchObjectResult : SearchResultBase
    {
        /// <summary>
        /// Several groups share one file; MailIn, MailOut, Agreement, Order and OtherDoc all use
        /// the same clerical icon. Groups missing from the map, such as All, get no icon.
        /// </summary>
        private static readonly Dictionary<SearchResultGroup, string> s_lstIconProvider =
            new Dictionary<SearchResultGroup, string>() 
            { 
                {SearchResultGroup.Contacts,"s_contacts.png"},
                {SearchResultGroup.Manager,"s_manager.png"},
                {SearchResultGroup.Action,"s_docs.png"},
                {SearchResultGroup.Procedure,"s_procedure.png"},
                {SearchResultGroup.MailIn,"s_clerical.png"},
                {SearchResultGroup.MailOut,"s_clerical.png"},
                {SearchResultGroup.Item,"s_estate.png"},
                {SearchResultGroup.DocTemplate,"s_docs.png"},
                {SearchResultGroup.Registry,"s_credit.png"},
                {SearchResultGroup.CurrRegistry,"s_current.png"},
                {SearchResultGroup.Finanalyze,"s_analize.png"},
                {SearchResultGroup.Agreement,"s_clerical.png"},
                {SearchResultGroup.Order,"s_clerical.png"},
                {SearchResultGroup.OtherDoc,"s_clerical.png"},
                {SearchResultGroup.Account,"s_income.png"},
                {SearchResultGroup.Transaction,"s_income.png"},
                {SearchResultGroup.Transfer,"s_income.png"},
                {SearchResultGroup.Assembly,"s_meeting.png"},
                {SearchResultGroup.Analytics,"s_analytics.png"},
            };
        /// <summary>
        /// id
        /// </summary>
        private string _id;
        private string _type;
        ImageSource _icon;
        /// <summary>
        /// Keyed by icon file name and owned by each instance, so every result loads its own image
        /// even when others of the same group already have one.
        /// </summary>
        private Dictionary<string, ImageSource> iconsWithSmOpt = new Dictionary<string, ImageSource>();
        public SearchObjectResult(string title, string type, string id, float score)
            : base(title, score)
        {
            this.Type = type;
            this.Id = id;
        }
        /// <summary>
        /// Тип объекта
        /// </summary>
        public string Type
        {
            get { return this._type; }
            set
            {
                this._type = value;
                OnPropertyChanged("Type");
            }
        }

        /// <summary>
        /// Id
        /// </summary>
        public string Id
        {
            get { return this._id; }
            set
            {
                this._id = value;
                OnPropertyChanged("Id");
            }
        }

        public Guid IdGuid
        {
            get
            {
                try
                {
                    // An id that does not parse as a Guid, including null, gives Guid.Empty
                    // because every exception is caught.
                    return new Guid(this._id);
                }
                catch
                {
                    return Guid.Empty;
                }
            }
        }

        #region Отображение

        /// <summary>
        /// Иконка объекта
        /// </summary>
        public ImageSource Icon
        {
            get
            {
                // Only a non-null icon is kept, so a failed load is tried again on the next read.
                if (this._icon == null)
                    this._icon = LoadIcon();
                return this._icon;
            }
        }

        /// <summary>
        /// Загрузка иконки объекта
        /// </summary>
        protected ImageSource LoadIcon()
        {
            try
            {
                // Any exception from here on, including one from converting the type name, is
                // logged and the method returns null.
                SearchResultGroup typeEnum = SearchResultGroupConverter.StringToEnum(this.Type);
                if (s_lstIconProvider.ContainsKey(typeEnum))
                {
                    string iconPath = s_lstIconProvider[typeEnum];
                    if (!this.iconsWithSmOpt.ContainsKey(iconPath))
                    {
                        ImageSource imgSrc = IconList.GetBitmapImage(iconPath);
                        // A null image is not stored, so the indexer below then throws
                        // KeyNotFoundException, which the catch logs before null is returned.
                        if(imgSrc!=null)
                            this.iconsWithSmOpt.Add(iconPath, imgSrc);
                    }
                    return this.iconsWithSmOpt[iconPath];
                }
                return null; 
            }
            catch (Exception ex)
            {
                _log.Error(ex);
            }
            return null;
        }

        #endregion

        /// <summary>
        /// Запрос подсказки
        /// </summary>
        public override void CreateToolTip()
        {
            this.ToolTip = this.Title;
        }
    }
}
