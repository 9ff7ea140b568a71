/*
 * Wraps one procedure's ManagerProcedure row and keeps its auction lots as a JSON array in the
 * json_biddings column. Constructors load the row through ManagerProcedureBO. Json and CurrentJson
 * read and write the whole lot list and a single selected lot, and DeleteLot and UpdateToDB write
 * the list back to the database. GetKMObject, with its helpers GetListPersonalItem and GetObject,
 * assembles a JSON list of property objects from the item list, the debtor debts and, for two
 * procedure types, the personal-item JSON. The remaining private methods send HTTP requests, and
 * Ajax is their entry point.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Net;
using System.IO;
using System.Text;
using System.Globalization;
using log4net;
using System.Web.Script.Serialization;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Base;
using GALRIRIX.GARTARO.Model.Assembly.Interfaces;
using GALRIRIX.GARTARO.Model.Assembly.JsonFactory;
using System.Web;

namespace GALRIRIX.GARTARO.Model.Auction
{
    public class AuctionAdapter: BaseAdapter
    {
        /// <summary>
        /// Filled only by LoadFromJSON, which stores a top-level JSON object here.
        /// </summary>
        private Dictionary<string, object> _dictionaryLotsJSON;

        /// <summary>
        /// Set only by the two-argument constructor; the one-argument constructor leaves it at
        /// Guid.Empty.
        /// </summary>
        private Guid _managerProcedureId;
        private Guid _auctionID;

        private string _curAuctionList;
        public string NameAuction;
        /// <summary>
        /// This is always the first row of the loaded set, so every member that reads it needs the
        /// set to hold at least one row; on an empty table the row indexer throws.
        /// </summary>
        private ManagerProcedureDS.ManagerProcedureRow _managerProcedureRow
        {
            get { return _managerProcedureRowSet.ManagerProcedure[0]; }
        }


        protected ILog _log = LogManager.GetLogger(typeof(AuctionAdapter));

        /// <summary>
        /// Each constructor fills this set once. Json writes go straight into its first row, and
        /// UpdateToDB saves the whole set.
        /// </summary>
        private readonly ManagerProcedureDS _managerProcedureRowSet = null;

        /// <summary>
        /// One serializer instance serves every JSON read and write in the adapter.
        /// </summary>
        private readonly JavaScriptSerializer _serializer = new JavaScriptSerializer();

        /// <summary>
        /// Создает новый экземпляр класса
        /// </summary>
        /// <param name="managerProcedureId">ID процедуры банкротства</param>
        public AuctionAdapter(Guid managerProcedureId)
        {
            // Only loads the row. CurrentJson and _managerProcedureId stay unset, and Json reads
            // whatever the column holds.
            _managerProcedureRowSet = ManagerProcedureBO.GetByManProcId(managerProcedureId, null);
        }

        /// <summary>
        /// Loads the row. When nameAuction is non-empty, it also stores in CurrentJson the
        /// re-serialized lot whose Наименование equals that name.
        /// </summary>
        public AuctionAdapter(Guid managerProcedureId, string nameAuction)
        {
            _managerProcedureId = managerProcedureId;
            _managerProcedureRowSet = ManagerProcedureBO.GetByManProcId(managerProcedureId, null);
            // A null column leaves Json empty, which deserializes to null, and the lot search
            // below is then skipped.
            if (!_managerProcedureRow.Isjson_biddingsNull())
                Json = _managerProcedureRow.json_biddings;
            // Json must hold a JSON array of objects for the casts below to succeed. When several
            // lots share the name, the last match overwrites CurrentJson.
            var listLots =  _serializer.DeserializeObject(Json);
            if (nameAuction != "" && listLots != null)
            {
                foreach (var obj in (IEnumerable<object>)listLots)
                {
                    var jsonDictionary = (Dictionary<string, object>)obj;
                    if (jsonDictionary["Наименование"].Equals(nameAuction))
                        CurrentJson = _serializer.Serialize(jsonDictionary);
                }
            }
        }

        public void UpdateToDB()
        {
            // Setting Json alone changes only the in-memory row; this call persists the set
            // through ManagerProcedureBO.Update.
            _managerProcedureRowSet.ManagerProcedure[0].json_biddings = Json;
            ManagerProcedureBO.Update(_managerProcedureRowSet, null);
        }
        public void CreateToDB()
        {

        }

        public void DeleteToDB()
        {

        }

        /// <summary>
        /// Конструктор создает новый экземпляр класса для хранения данных аукциона
        /// </summary>
        public AuctionAdapter()
        {
            // Creates an empty data set that has not been read from the database.
            _managerProcedureRowSet = new ManagerProcedureDS();
            if (_managerProcedureRowSet.ManagerProcedure.Count > 0)
                LoadFromJSON(_managerProcedureRowSet.ManagerProcedure[0].json_biddings);
        }

        /// <summary>
        /// Rebuilds the lot list from jsonBidding, keeping the original order. Every lot whose
        /// Наименование equals that of jsonLot is replaced by jsonLot itself, and the rest are
        /// kept; the result goes to Json and is saved. Example: lots A and B with a jsonLot named B
        /// give A followed by jsonLot. With no match, the list is saved unchanged.
        /// </summary>
        public void DeleteLot(object jsonBidding, object jsonLot)
        {
            var jsonBiddingList = new List<object>();
            var jsonPriceDictionary = (Dictionary<string, object>)jsonLot;
            foreach (var lot in (IEnumerable<object>)jsonBidding)
            {
                var dict = (Dictionary<string, object>)lot;
                if (dict["Наименование"].Equals(jsonPriceDictionary["Наименование"]))
                    dict = jsonPriceDictionary;

                jsonBiddingList.Add(dict);
            }
            Json = _serializer.Serialize(jsonBiddingList);
            UpdateToDB();
        }
        /// <summary>
        /// Builds the JSON array in three passes, in this order: item-list entries, debtor debts,
        /// then personal items. Every query in all three passes uses manProcId, not the row loaded
        /// by the constructor.
        /// </summary>
        public string GetKMObject(Guid manProcId)
        {
            var dataSetKM = ItemListBO.GetList(manProcId);
            IList<Dictionary<string, object>> listKeysValuesKM = new List<Dictionary<string, object>>();
            //получаем km-объект
            for (int k = 0; k < dataSetKM.ItemList.Count; k++)
            {
                var km = dataSetKM.ItemList[k];

                string address = "";

                // Only items in these groups read an address, taken from the item's JSON as
                // RealEstateInfo. Items in other groups, and items with no JSON, keep an empty
                // address.
                if (km.g_name.Equals("Земельный участок") || km.g_name.Equals("Здания") || km.g_name.Equals("Сооружения")|| km.g_name.Equals("Изолированное помещение") || km.g_name.Equals("Сооружения"))
                {
                    if (!km.IsjsonNull())
                    {
                        RealEstateInfo realEstateInfo = _serializer.Deserialize<RealEstateInfo>(km.json);
                        if (realEstateInfo != null)
                        {
                            address = realEstateInfo.Address;
                        }
                    }
                }
                // Items in these two groups are left out. Every other item is added with
                // price_estimation as its price and its name reused as its text.
                if (!km.g_name.Equals("НДС (Налог на добавленную стоимость)") && !km.g_name.Equals("Денежные средства"))
                {
                    
                    // Item-list entries carry no vehicle or registration details, so GetObject
                    // receives empty strings for all of those fields.
                    listKeysValuesKM.Add(GetObject(km.item_id.ToString(), km.name, km.g_name, km.price_estimation, km.name, address, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""));

                }
            }
            var deptorsData = DeptorDebtsBO.GetDeptors(manProcId);
            for (int k = 0; k < deptorsData.DeptorsDebt.Count; k++)
            {
                var deptorsDebt = deptorsData.DeptorsDebt[k];
                // The group name here is fixed and matches neither branch of GetObject's switch,
                // so debt entries get only the base fields and the address.
                listKeysValuesKM.Add(GetObject(deptorsDebt.ID.ToString(), deptorsDebt.DebitorName, "Дебиторская задолженность", deptorsDebt.DebtValue, deptorsDebt.DebitorName, deptorsDebt.DebitorAddress, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""));
            }
            //проверку под процедуру банкротсва физ
            var managerProcedureRowData = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(manProcId, null).ManagerProcedure[0];

            // Personal items are added only for these two procedure types. The procedure row is
            // read again here by manProcId.
            if (managerProcedureRowData.procedure_id.Equals(GALRIRIX.GARTARO.Data.DBCommon.GetGuid(DBCommon.ManagerProcedureType.FinalResultNotityIndivid)) || managerProcedureRowData.procedure_id.Equals(GALRIRIX.GARTARO.Data.DBCommon.GetGuid(DBCommon.ManagerProcedureType.ConsideringMeasuresFaculityIndivid)))
            {
                //добавка элементов имущества для физлица
                var dataSetPersonal = PersonalItemBO.GetByManProcId(manProcId);
                // Only the first PersonalItem row is used.
                if (dataSetPersonal.PersonalItem.Count > 0)
                {
                    
                    var personal = dataSetPersonal.PersonalItem[0].json;
                    // The null checks below catch JSON null values only. The keys Data, Immovable,
                    // Movable and Cash must still be present, because the dictionary indexer
                    // throws on a missing key.
                    var dictionaryPersonalItemJSON = (Dictionary<string, object>)_serializer.DeserializeObject(personal);

                    if (dictionaryPersonalItemJSON != null)
                    {
                        var dictionaryPersonalItemDataJSON = (Dictionary<string, object>)dictionaryPersonalItemJSON["Data"];
                        if (dictionaryPersonalItemDataJSON != null)
                        {
                            var dictionaryImmovableJSON = (Dictionary<string, object>)dictionaryPersonalItemDataJSON["Immovable"];
                            if (dictionaryImmovableJSON != null)
                            {

                                // Each call appends the array found under one key and tags every
                                // element with the given group name. The list grows in place.
                                GetListPersonalItem(dictionaryImmovableJSON, listKeysValuesKM, "Land", "Земельный участок");
                                GetListPersonalItem(dictionaryImmovableJSON, listKeysValuesKM, "Home", "Жилые дома");
                                GetListPersonalItem(dictionaryImmovableJSON, listKeysValuesKM, "Apartments", "Квартиры");
                                GetListPersonalItem(dictionaryImmovableJSON, listKeysValuesKM, "Garages", "Гаражи");
                                GetListPersonalItem(dictionaryImmovableJSON, listKeysValuesKM, "Other", "Иное недвижимое имущество");
                            }

                            var dictionaryMovableJSON = (Dictionary<string, object>)dictionaryPersonalItemDataJSON["Movable"];
                            if (dictionaryMovableJSON != null)
                            {
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Cars", "Автомобили легковые");
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Lorries", "Автомобили грузовые");
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Moto", "Мототранспортные средства");
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Agricultural", "Сельскохозяйственная техника");
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Water", "Водный транспорт");
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Air", "Воздушный транспорт");
                                // The key Other also appears under Immovable and under Cash, and
                                // each time it maps to a different group.
                                GetListPersonalItem(dictionaryMovableJSON, listKeysValuesKM, "Other", "Иные транспортные средства");
                            }

                            // Shares, OtherSecurities and MeansOfIndividualization are read
                            // directly from Data, not from a sub-object.
                            GetListPersonalItem(dictionaryPersonalItemDataJSON, listKeysValuesKM, "Shares", "Акции и иное участие в коммерческих организациях");
                            GetListPersonalItem(dictionaryPersonalItemDataJSON, listKeysValuesKM, "OtherSecurities", "Ценные бумаги");
                            var dictionaryCashJSON = (Dictionary<string, object>)dictionaryPersonalItemDataJSON["Cash"];
                            if (dictionaryCashJSON != null)
                            {
                                GetListPersonalItem(dictionaryCashJSON, listKeysValuesKM, "Jewelry", "Драгоценности, в том числе ювелирные украшения, и другие предметы роскоши");
                                GetListPersonalItem(dictionaryCashJSON, listKeysValuesKM, "Art", "Предметы искусства");
                                GetListPersonalItem(dictionaryCashJSON, listKeysValuesKM, "Professional", "Имущество, необходимое для профессиональных занятий");
                                GetListPersonalItem(dictionaryCashJSON, listKeysValuesKM, "Other", "Иное ценное имущество");
                            }
                            GetListPersonalItem(dictionaryPersonalItemDataJSON, listKeysValuesKM, "MeansOfIndividualization", "Исключительные права на результаты интеллектуальной деятельности и приравненные к ним средства индивидуализации");

                        }
                    }
                }
            }


            return _serializer.Serialize(listKeysValuesKM);
        }

        /// <summary>
        /// Appends one GetObject entry per element of personalItemObject[nameElement] and returns
        /// the same list it was given. Each element must have name, report_string, an address
        /// object with a text key, and the price key chosen below.
        /// </summary>
        public IList<Dictionary<string, object>> GetListPersonalItem(Dictionary<string, object> personalItemObject, 
                                                                    IList<Dictionary<string, object>> listObjectKM, 
                                                                    string nameElement,
                                                                    string groupName)
        {
            Dictionary<string, object> personalItem;
            double priceEstimation = 0;
            
            // These locals are declared once for the whole loop. Because groupName is fixed for a
            // call, either every element overwrites them or none does. For groups outside both
            // switch branches they stay empty.
            string model = "";
            string yearOfManufacture = "";
            string regNumber = "";
            string color = "";
            string numberEngine = "";
            string numberBody = "";
            string numberChassis = "";
            string PTSnumber = "";
            string powerLs = "";
            string vin = "";

            string data = "";
            string number = "";
            string foundation = "";
            string type_right = "";
            string kadastr_number = "";
            string area = "";

            foreach (var element in (IEnumerable<object>)personalItemObject[nameElement])
            {
                personalItem = (Dictionary<string, object>)element;
                // Reset for each element so that a missing price is not carried over from the
                // previous element.
                priceEstimation = 0;
                // Securities keep their price in total_cost_appraiser; every other kind keeps it
                // in cost_appraiser.
                if (nameElement == "OtherSecurities")
                {
                    if (!string.IsNullOrEmpty((string)personalItem["total_cost_appraiser"]))
                    {
                        // A comma is replaced by a dot and the value is parsed with the invariant
                        // culture, so "1500.50" and "1500,50" both parse as 1500.5.
                        priceEstimation = Convert.ToDouble(personalItem["total_cost_appraiser"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);
                    };
                }
                else
                {
                    if (!string.IsNullOrEmpty((string)personalItem["cost_appraiser"]))
                    {
                        priceEstimation = Convert.ToDouble(personalItem["cost_appraiser"].ToString().Replace(",", "."), CultureInfo.InvariantCulture);
                    };
                }
                
                switch (groupName)
                {
                    case "Автомобили легковые":
                    case "Автомобили грузовые":
                    case "Мототранспортные средства":
                    case "Сельскохозяйственная техника":
                    case "Водный транспорт":
                    case "Воздушный транспорт":
                    case "Иные транспортные средства":
                        model = (string)personalItem["model"];
                        yearOfManufacture = (string)personalItem["year"];
                        regNumber = (string)personalItem["gos_number"];
                        color = (string)personalItem["color"];
                        numberEngine = (string)personalItem["engine_number"];
                        numberBody = (string)personalItem["body_number"];
                        numberChassis = (string)personalItem["chassis_number"];
                        PTSnumber = (string)personalItem["pts"];
                        powerLs = (string)personalItem["power_engine"];
                        vin = (string)personalItem["identification_number"];
                        break;
                    case "Земельный участок":
                    case "Жилые дома":
                    case "Квартиры":
                    case "Гаражи":
                    case "Иное недвижимое имущество":
                        data = (string)personalItem["purchase_date"];
                        // Both number and kadastr_number are read from kadastr_number, so Номер in
                        // Гос_регистрация_права always equals Кадастровый_номер.
                        number = (string)personalItem["kadastr_number"];
                        foundation = (string)personalItem["purchase_name"];
                        type_right = (string)personalItem["vid"];
                        kadastr_number = (string)personalItem["kadastr_number"];
                        area = (string)personalItem["area"];
                        break;
                }
                
                var address = (Dictionary<string, object>)personalItem["address"];
                // Each element gets a fresh Guid as its id, so the same stored item receives a
                // different id on every call.
                listObjectKM.Add(GetObject(Guid.NewGuid().ToString(),
                                            (string)personalItem["name"],
                                            groupName, 
                                            priceEstimation,
                                            (string)personalItem["report_string"],
                                            (string)address["text"], 
                                            model, 
                                            yearOfManufacture, 
                                            regNumber, 
                                            color, 
                                            numberEngine, 
                                            numberBody, 
                                            numberChassis, 
                                            PTSnumber, 
                                            powerLs, 
                                            vin,
                                            data,
                                            number,
                                            foundation,
                                            type_right,
                                            kadastr_number,
                                            area
                                          ));
            }

            return listObjectKM;
        }

        /// <summary>
        /// Returns a dictionary with a top-level id and text, plus a kmobject dictionary holding
        /// the name, group, text, price and an Информация_об_объекте entry with the address.
        /// Real-estate groups also get Вид, Кадастровый_номер, Назначение, Площадь and a
        /// Гос_регистрация_права subtree. Vehicle and machine groups get model, year, registration,
        /// the numbers and power. Any other group gets only the base fields.
        /// </summary>
        public Dictionary<string, object> GetObject(string id, string name, string groupName, double priceEstimation, string text, string address, string model = "", string yearOfManufacture = "", string regNumber = "", string color = "", string numberEngine = "", string numberBody = "", string numberChassis = "", string PTSnumber = "", string powerLs = "", string vin = "", string data = "", string number = "", string foundation = "", string type_right = "", string kadastr_number = "", string area = "")
        {
            var kmObject = new Dictionary<string, object>();
            kmObject["id"] = id;
            kmObject["text"] = text;
            kmObject["kmobject"] = new Dictionary<string, object>();
            var kmObjectIn = (Dictionary<string, object>)kmObject["kmobject"];
            kmObjectIn["id"] = id;
            kmObjectIn["СокращённоеНазвание"] = name;
            kmObjectIn["Группа"] = groupName;
            kmObjectIn["text"] = text;
            kmObjectIn["ОценочнаяСтоимость"] = priceEstimation; 
            kmObjectIn["Информация_об_объекте"] = new Dictionary<string, object>();
            var inFormationForTable = (Dictionary<string, object>)kmObjectIn["Информация_об_объекте"];
            inFormationForTable["Адрес"] = address;

            switch (groupName)
            {
                case "Здания":
                case "Земельный участок":
                case "Квартиры":
                case "Жилое помещение":
                case "Жилые дома":
                case "Гаражи":
                case "Иное недвижимое имущество":
                    // Вид and Назначение both repeat the group name.
                    inFormationForTable["Вид"] = groupName;
                    inFormationForTable["Кадастровый_номер"] = kadastr_number;
                    inFormationForTable["Назначение"] = groupName;
                    inFormationForTable["Площадь"] = area;
                    kmObjectIn["Гос_регистрация_права"] = new Dictionary<string, object>();
                    var gosRegistration = (Dictionary<string, object>)kmObjectIn["Гос_регистрация_права"];
                    gosRegistration["Дата"] = data;
                    gosRegistration["Номер"] = number;
                    gosRegistration["Основание"] = foundation;
                    gosRegistration["Вид_права"] = type_right;
                    break;
                case "Машины и оборудование":
                case "Автомобили легковые":
                case "Автомобили грузовые":
                case "Мототранспортные средства":
                case "Сельскохозяйственная техника":
                case "Водный транспорт":
                case "Воздушный транспорт":
                case "Иные транспортные средства":
                    // Дата_постановка_на_учёт, Свидетельство_номер and квт always stay empty, and
                    // Цвет and Гамма both take color.
                    kmObjectIn["Дата_постановка_на_учёт"] = "";
                    kmObjectIn["Модель"] = model;
                    kmObjectIn["Год_выпуска"] = yearOfManufacture;
                    kmObjectIn["Регистрационный_номер"] = regNumber;
                    kmObjectIn["Цвет"] = color;
                    kmObjectIn["Гамма"] = color;
                    kmObjectIn["Номер"] = new Dictionary<string, object>();
                    var numberObject = (Dictionary<string, object>)kmObjectIn["Номер"];
                    numberObject["двигателя"] = numberEngine;
                    numberObject["кузова"] = numberBody;
                    numberObject["шасси"] = numberChassis;
                    kmObjectIn["ПТС_номер"] = PTSnumber;
                    kmObjectIn["Свидетельство_номер"] = "";
                    kmObjectIn["Мощность"] = new Dictionary<string, object>();
                    var power = (Dictionary<string, object>)kmObjectIn["Мощность"];
                    power["лс"] = powerLs;
                    power["квт"] = "";
                    kmObjectIn["VIN"] = vin;
                    break;
            }
            return kmObject;
        }

        /// <summary>
        /// Serializes the debtor, manager and procedure info together with today's date in
        /// DD_MM_YYYY format. All of the lookups use the ids stored on the loaded row.
        /// </summary>
        public string GetProcedureData(Guid manProcId)
        {
            IContentCollector contentCollector = new ContentCollector(_managerProcedureRow.manproc_id);
            Dictionary<string, object> keysValues = new Dictionary<string, object>();
            keysValues["Должник"] = DeptorBO.GetDebtorInfo(_managerProcedureRow.deptor_id);
            keysValues["Управляющий"] = ManagerBO.GetManagerInfo(_managerProcedureRow.manager_id);
            keysValues["Процедура"] = ManagerProcedureBO.GetManagerProcedureInfo(_managerProcedureRow.manproc_id);
            keysValues["Текущая_дата"] = Util.GetDate(DateTime.Today, Util.DateFormat.DD_MM_YYYY);
            return _serializer.Serialize(keysValues);
        }

        /// <summary>
        /// Reads the row's manproc_id, so it equals the id of the procedure the adapter was built
        /// for.
        /// </summary>
        public Guid AuctionID { get { return _managerProcedureRow.manproc_id; } }

        public string Json
        {
            // A null column reads as an empty string, and the setter writes only into the
            // in-memory row.
            get { return _managerProcedureRow.Isjson_biddingsNull() ? string.Empty : _managerProcedureRow.json_biddings; }
            set { _managerProcedureRow.json_biddings = value; }
        }

        public string CurrentJson
        {
            // Reads as empty while the json_biddings column is null, whatever lot was stored.
            // Otherwise it returns the lot picked by the constructor or the value last set.
            get { return _managerProcedureRow.Isjson_biddingsNull() ? string.Empty : _curAuctionList; }
            set { _curAuctionList = value; }
        }

        public override System.Data.DataTable GetTable()
        {
            // Returns the loaded set's ManagerProcedure table as the adapter's table.
            return _managerProcedureRowSet.ManagerProcedure;
        }

        private void LoadFromJSON(string json)
        {
            // The top-level JSON must be an object; a JSON array would fail the cast.
            _dictionaryLotsJSON = (Dictionary<string, object>)_serializer.DeserializeObject(json);
        }

        /// <summary>
        /// With status OK, returns the whole body. For any other status, returns at most the first
        /// 100 lines, stopping early at the end of the stream.
        /// </summary>
        private static string GetStringContent(HttpStatusCode status, StreamReader readStream)
        {
            if (HttpStatusCode.OK == status)
                return readStream.ReadToEnd();
            var sbLog = new StringBuilder();
            for (int k = 0; k < 100; k++) // читаем 100 строк подобранных эмпирическим путем
            {
                string l = readStream.ReadLine();
                if (null == l)
                    break;
                sbLog.AppendLine(l);
            }
            return sbLog.ToString();
        }

        private WebProxy SetProxy(Settings settings)
        {
            return new WebProxy(settings.AProxyServer, settings.AProxyPort);
        }

        /// <summary>
        /// Sends a GET request, through the proxy from Settings when AUseProxy is on. An error
        /// response with a non-OK status is logged and returns a fixed error text with that status.
        /// Any other WebException falls through to the same text with BadRequest, and exceptions of
        /// other types propagate.
        /// </summary>
        private string HttpWebRequestGetContent(string url, out HttpStatusCode status)
        {
            var request = (HttpWebRequest)WebRequest.Create(url);
            Settings set = Settings.Instance;
            if (Settings.Instance.AUseProxy) request.Proxy = SetProxy(set);

            try
            {
                using (var response = (HttpWebResponse)request.GetResponse())
                {
                    using (Stream readStream = response.GetResponseStream())
                    {

                        using (var readStream1 = new StreamReader(readStream, Encoding.UTF8))
                        {
                            status = response.StatusCode;
                            return GetStringContent(status, readStream1);
                        }
                    }
                }
            }
            catch (WebException we1)
            {
                var errorResponse = (HttpWebResponse)we1.Response;
                if (errorResponse != null && errorResponse.StatusCode != HttpStatusCode.OK)
                {
                    status = errorResponse.StatusCode;
                    _log.Error(we1.Response, we1);
                    return "Ошибка доступа к удаленному серверу";
                }
            }
            status = HttpStatusCode.BadRequest;
            return "Ошибка доступа к удаленному серверу";
        }

        /// <summary>
        /// There is no catch here, so a WebException from GetResponse reaches the caller.
        /// </summary>
        private static string GetContent(HttpWebRequest request, out HttpStatusCode status)
        {
            using (var response = (HttpWebResponse)request.GetResponse())
            {
                using (Stream readStream = response.GetResponseStream())
                {
                    using (var readStream1 = new StreamReader(readStream, Encoding.UTF8))
                    {
                        status = response.StatusCode;
                        return GetStringContent(status, readStream1);
                    }
                }
            }
        }

        /// <summary>
        /// Sends data as a form-urlencoded POST body encoded as ASCII. ContentLength is set from
        /// data's character count, so data must be ASCII text for the length to match the bytes
        /// written.
        /// </summary>
        private string HttpWebRequestGetContent(string url, string data, out HttpStatusCode status)
        {
            var httpWebRequest = (HttpWebRequest)WebRequest.Create(url);
            httpWebRequest.Method = "POST";
            httpWebRequest.ContentLength = data.Length;
            httpWebRequest.ContentType = "application/x-www-form-urlencoded";
            using (var streamWriter = httpWebRequest.GetRequestStream())
            {
                var ascii = new ASCIIEncoding();
                byte[] postBytes = ascii.GetBytes(data);
                streamWriter.Write(postBytes, 0, postBytes.Length);
                streamWriter.Flush();
                streamWriter.Close();
            }
            return GetContent(httpWebRequest, out status);
        }

        /// <summary>
        /// Reads url, type and data from options by reflection, so options can be any object,
        /// anonymous ones included, that exposes those public properties. A url that does not start
        /// with http gets a fixed host prefix. A request is sent only when data is a string, and
        /// then always as a POST.
        /// </summary>
        public void Ajax(Object options)
        {
            var url = (string)AccessProp(options, "url");
            if (!url.StartsWith("http")) url = "http://devserver.example" + url;

            var type_req = (string)AccessProp(options, "type");

            var status = HttpStatusCode.InternalServerError;
            string content = string.Empty;

            var data = AccessProp(options, "data");
            var data_str = data as string;
            if (null != data_str)
            {
                content = HttpWebRequestGetContent(url, data_str, out status);
            }
        }

        private static object AccessProp(object js_res, string field_name)
        {
            // Reads a public property by name on the runtime type. Because the lookup happens only
            // at run time, a misspelt name fails only when this method is called.
            return js_res.GetType().InvokeMember(field_name, System.Reflection.BindingFlags.GetProperty, null, js_res, new object[] { });
        }
    }
}
