/*
 * Wraps one row of the personal-item table and that row's JSON text, which is loaded by item id,
 * loaded by parent procedure id, or created new. Every constructor first runs the parameterless
 * one, which builds a dataset holding one new row, and may then replace that dataset with a loaded
 * one. Each time a constructor changes the source text, the text is parsed into a dictionary.
 * Changes go back through the business-object layer with no transaction.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Web.Script.Serialization;
using log4net;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Base;
using GALRIRIX.GARTARO.Data;

namespace GALRIRIX.GARTARO.Model.PersonalItem
{
    public class PersonalItemAdapter : BaseAdapter
    {
        protected ILog _log = LogManager.GetLogger(typeof(PersonalItemAdapter));

        private readonly GALRIRIX.GARTARO.Data.PersonalItemDS _ds = null;
        private readonly JavaScriptSerializer _ser = new JavaScriptSerializer();

        /// <summary>
        /// Every property reads and writes the first row of the current dataset, so the table must
        /// hold at least one row or indexing throws.
        /// </summary>
        private GALRIRIX.GARTARO.Data.PersonalItemDS.PersonalItemRow _personalItemRow
        {
            get
            {
                return _ds.PersonalItem[0];
            }
        }

        /// <summary>
        /// Конструктор для существующей записи по уникальному идентификатору записи.
        /// </summary>
        /// <param name="personalItemId">Уникальный идентификатор записи.</param>
        public PersonalItemAdapter(Guid personalItemId)
            : this()
        {
            // The freshly built dataset is replaced by the one loaded by id, and that row's JSON
            // is then parsed.
            _ds = PersonalItemBO.GetById(personalItemId);
            ParseJson(_personalItemRow.json);
        }

        /// <summary>
        /// Конструктор для данных в которых нет идентификатора (которые только нужно создать).
        /// </summary>
        /// <param name="manProcId">Уникальный идентификатор родительской записи.</param>
        /// <param name="jsonString">Данные в формате Json.</param>
        public PersonalItemAdapter(Guid manProcId, Guid personalItemId, string jsonString = "")
            : this()
        {
            // The field is assigned only after this() has already created the row, which is why
            // the row's parent id is also set explicitly below.
            _manProcId = manProcId;
            ParseJson(_personalItemRow.json);
            _personalItemRow.manproc_id = manProcId;

            // устанавливаем данные в формате JSON.
            if (jsonString != "")
            {
                _personalItemRow.json = jsonString;
                ParseJson(jsonString);
            }
            // поиск записи по параметрам (manProcId) записи
            var ds = PersonalItemBO.GetByManProcId(manProcId);
            if ( ds.PersonalItem.Count != 0)
            {
                _ds = ds;
                ParseJson(_personalItemRow.json);
            }
            
        }

        /// <summary>
        /// Конструктор для новой записи.
        /// </summary>
        public PersonalItemAdapter()
            : base()
        {
            _ds = new PersonalItemDS();
            // The row is built from _manProcId before any calling constructor body has run.
            _ds.PersonalItem.AddPersonalItemRow(PersonalItemBO.NewPersonalItemRow(_ds, _manProcId));
            _personalItemRow.SetauthorNull();
            ParseJson(_personalItemRow.json);
        }

        private Dictionary<string, object> json;

        private void ParseJson(string json)
        {
            // The result is cast to a dictionary, so the text must hold a top-level JSON object;
            // the new dictionary replaces the previous one.
            this.json = (Dictionary<string, object>)_ser.DeserializeObject(json);
        }

        #region [ Свойства ]

        /// <summary>
        /// Уникальный идентификатор записи.
        /// </summary>
        public Guid PersonalItemID { get { return _personalItemRow.item_id; } }

        /// <summary>
        /// Уникальный идентификатор родительской записи.
        /// </summary>
        private Guid _manProcId;
        /// <summary>
        /// Reads and writes the row column, not the _manProcId field.
        /// </summary>
        public Guid ManProcId {
            get
            {
                return _personalItemRow.manproc_id;
            }
            set
            {
                _personalItemRow.manproc_id = value;
            }
        }
        /// <summary>
        /// Данные в формате Json.
        /// </summary>
        public String Json
        {
            get
            {
                // A null column yields a skeleton in which every property category is present as
                // an empty array, so callers always receive JSON with the full structure.
                if (_personalItemRow.IsjsonNull())
                    return "{\"Data\":{\"Mortgagee\":[],\"Immovable\":{\"Land\":[],\"Home\":[],\"Apartments\":[],\"Garages\":[],\"Other\":[]},\"Movable\":{\"Cars\":[],\"Lorries\":[],\"Moto\":[],\"Agricultural\":[],\"Water\":[],\"Air\":[],\"Other\":[]},\"Accounts\":{\"Account\":[],\"Cash\":[]},\"Shares\":[],\"OtherSecurities\":[],\"Cash\":{\"Jewelry\":[],\"Art\":[],\"Professional\":[],\"Other\":[]},\"AccountsReceivable\":[],\"MeansOfIndividualization\":[],\"NewGroup\":[]}}";
                else
                    return _personalItemRow.json;
            }
            set
            {
                // Only the row column changes; the parsed dictionary is not refreshed.
                _personalItemRow.json = value;
            }
        }

        #endregion

        public override DataTable GetTable() { return _ds.PersonalItem; }

        public void UpdateToDB()
        {
            // Json is written back first, so a null column is saved as the empty skeleton rather
            // than as null.
            _ds.PersonalItem[0].json = Json;

            PersonalItemBO.Update(_ds, (OleDbTransaction)null);
        }
        public void CreateToDB()
        {
            PersonalItemBO.Create(_ds, (OleDbTransaction)null);
        }
        public void DeleteToDB()
        {
            // Deletion uses the id of the first row.
            PersonalItemBO.Delete(_ds.PersonalItem[0].item_id);
        }
    }
}
