/*
 * Wraps one creditors' meeting row (row 0 of an AssemblyDS) and holds the meeting's data in two
 * forms: typed columns of that row and a JSON document in its json column, which ParseJSON parses
 * into the shared _dictionary. Constructors load or create the row and then reparse its json, so
 * the dictionary matches whichever dataset the adapter ends up holding. Date setters write the
 * column and the dictionary together and reserialize the JSON, while agenda, participant and
 * address getters read from the dictionary. AssemblyParticipantList first totals claim sums into
 * four fields, and AddAssemblyParticipant divides by them to get vote shares. Message builders
 * combine these values with procedure, manager and debtor rows into notice text, and the static
 * representative helpers write participant data through AssemblyRepresentativeBO.
 */
using System;
using System.Collections.Generic;
using System.Text;
using GALRIRIX.Common.DataMap;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using log4net;
using System.Data;
using System.Collections;
using System.Web.Script.Serialization;
using System.Web.UI;
using System.Text.RegularExpressions;
using GALRIRIX.GARTARO.Model.Base;
using Slepov.Russian.Morpher;
using GALRIRIX.GARTARO.Common;
using System.Security.Cryptography;
using static GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO;
using System.Linq;


namespace GALRIRIX.GARTARO.Model.Assembly
{
    /// <summary>
    /// Exposes the meeting table to BaseAdapter through GetTable; every other member works on the
    /// single row that _assemblyRow returns.
    /// </summary>
    public class AssemblyAdapter : Base.BaseAdapter
    {

        /// <summary>
        /// Used in one place, ЕстьВопросыДляЗалоговыхКредиторов, to record a failure that the
        /// method then swallows.
        /// </summary>
        protected ILog _log = LogManager.GetLogger(typeof(AssemblyAdapter));
        /// <summary>
        /// Although readonly, this field is assigned in more than one constructor: a chained
        /// constructor first builds a blank dataset here, and the calling constructor may then
        /// replace it with a loaded or supplied one.
        /// </summary>
        private readonly AssemblyDS ds = null;
        /// <summary>
        /// One serializer serves both directions: ParseJSON reads with it, and the date setters and
        /// address getters write with it. JSON objects come back as Dictionary&lt;string,
        /// object&gt;, which is the type every cast in this class expects.
        /// </summary>
        private readonly JavaScriptSerializer _ser = new JavaScriptSerializer();
        /// <summary>
        /// Parsed form of the row's json column, replaced on each ParseJSON call. Getters read it,
        /// and date setters write into it and then reserialize it back into json, so it must stay
        /// in step with _assemblyRow.
        /// </summary>
        private Dictionary<string, object> _dictionary;
        /// <summary>
        /// Backing fields for the four claim totals. AssemblyParticipantList resets and fills them,
        /// and AddAssemblyParticipant reads them as denominators for each participant's shares.
        /// </summary>
        private decimal claimSum;
        private decimal presentClaimSum;
        private decimal claimUnsecuredSum;
        private decimal presentClaimUnsecuredSum;

        /// <summary>
        /// Always row 0 of the Assembly table. On a dataset with no rows, the indexer throws, so
        /// every property of the adapter relies on the dataset holding at least one meeting row.
        /// </summary>
        private AssemblyDS.AssemblyRow _assemblyRow
        {
            get { return ds.Assembly[0]; }
        }

        #region Constructors

        /// <summary>
        /// Every other constructor chains here, so each adapter starts from a new dataset with one
        /// new meeting row marked as not done and incomplete; later constructors may swap that
        /// dataset out.
        /// </summary>
        public AssemblyAdapter()
        {
            ds = new AssemblyDS();
            // The row must be added before any _assemblyRow access, because that property reads
            // row 0 of the table.
            ds.Assembly.AddAssemblyRow(AssemblyBO.NewAssemblyDatesRow(ds));
            _assemblyRow.done = false;
            _assemblyRow.incomplete = true;
            _assemblyRow.inspection_address = false;

            // A new meeting starts with no author, no publication number or date, and no
            // document-review or registration windows; the getters for those four windows throw
            // until the windows are set.
            _assemblyRow.SetauthorNull();
            _assemblyRow.SetmsgInFedresursDateNull();
            _assemblyRow.SetmsgInFedresursNumberNull();

            _assemblyRow.Setassembly_doc_beginNull();
            _assemblyRow.Setassembly_doc_endNull();
            _assemblyRow.Setassembly_reg_beginNull();
            _assemblyRow.Setassembly_reg_endNull();

            // Parses whatever json NewAssemblyDatesRow put into the new row, so that _dictionary
            // is usable even for a meeting that has not been stored yet.
            ParseJSON(_assemblyRow.json);
        }
        /// <summary>
        /// The blank dataset from this() is discarded and replaced by the stored meeting; parsing
        /// again is needed because the dictionary still holds the blank row's JSON.
        /// </summary>
        public AssemblyAdapter(Guid assemblyId) : this()
        {
            ds = AssemblyBO.GetByID(assemblyId);
            ParseJSON(_assemblyRow.json);

        }
        /// <summary>
        /// Sets manproc_id on the blank row first. If GetCurrentAssembly finds no meeting for the
        /// procedure on that date, the adapter keeps this new row, already tied to the procedure;
        /// if it finds one, that dataset replaces the blank and its JSON is parsed.
        /// </summary>
        public AssemblyAdapter(Guid manProcId, DateTime dateAssembly) : this()
        {
            AssemblyDS.AssemblyRow row = _assemblyRow;
            row.manproc_id = manProcId;
            AssemblyDS adsById = AssemblyBO.GetCurrentAssembly(manProcId, dateAssembly);
            if (adsById.Assembly.Count > 0)
            {
                ds = adsById;
                ParseJSON(_assemblyRow.json);
            }
        }

        /// <summary>
        /// As (manProcId, dateAssembly), for a meeting of the given kind: a meeting not stored yet
        /// takes that kind.
        /// </summary>
        public AssemblyAdapter(Guid manProcId, DateTime dateAssembly, AssemblyType type) : this(manProcId, dateAssembly)
        {
            // The type is written only when the row is still in the Added state, which is the case
            // for the blank row kept when no stored meeting was found; a row in any other state
            // keeps its own type.
            if (_assemblyRow.RowState == DataRowState.Added) _assemblyRow.type = (int)type;
        }

        /// <summary>
        /// Holds the caller's dataset by reference, so edits made through this adapter show up in
        /// the caller's dataset and in what the caller later saves.
        /// </summary>
        public AssemblyAdapter(AssemblyDS assemblyDS) : this()
        {
            ds = assemblyDS;
            ParseJSON(_assemblyRow.json);
        }

        /// <summary>
        /// ImportRow copies the row's values and row state into a fresh dataset, so edits through
        /// this adapter leave the source row unchanged.
        /// </summary>
        public AssemblyAdapter(AssemblyDS.AssemblyRow assemblyRow) : this()
        {
            ds = new AssemblyDS();
            ds.Assembly.ImportRow(assemblyRow);
            ParseJSON(_assemblyRow.json);
        }
        #endregion

        #region Database

        /// <summary>
        /// Setters such as Json, the date properties and ManProcId change only the in-memory row;
        /// nothing reaches storage until this call or CreateToDB.
        /// </summary>
        public void UpdateToDB()
        {
            AssemblyBO.Update(this.ds);
        }

        /// <summary>
        /// Returns the same row 0 after AssemblyBO.Create has processed the dataset, so the caller
        /// reads the row as it stands after creation.
        /// </summary>
        public AssemblyDS.AssemblyRow CreateToDB()
        {
            AssemblyBO.Create(ds);
            return _assemblyRow;
        }

        /// <summary>
        /// Passes the row and true to AssemblyBO.Delete and returns its result unchanged.
        /// </summary>
        public bool DeleteToDB()
        {
            return AssemblyBO.Delete(_assemblyRow, true);
        }

        #endregion

        #region Implemented Abstract Methods

        public override DataTable GetTable()
        {
            return this.ds.Assembly;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Can change after construction: the Json setter rewrites assembly_id whenever the JSON's
        /// idСобрания differs from it.
        /// </summary>
        public Guid AssemblyID
        {
            get { return _assemblyRow.assembly_id; }
        }

        public Boolean Done
        {
            get
            {
                return _assemblyRow.done;
            }
        }

        public Boolean Incomplete
        {
            get
            {
                return _assemblyRow.incomplete;
            }
        }

        public string Json
        {
            get
            {
                // A null json column is returned as null instead of going through the typed
                // accessor, which would throw on a null column.
                if (_assemblyRow.IsjsonNull()) return null;
                return _assemblyRow.json;
            }
            set
            {
                // Order matters: the new text is parsed first so that the date setters below write
                // into the new dictionary and not the old one. Each of those setters reserializes
                // the dictionary, and the final assignment then replaces json with the caller's
                // exact text. A missing key throws KeyNotFoundException, and a date text that
                // DateTime.Parse cannot read under the current culture throws FormatException.
                ParseJSON(value);
                AssemblyDate = DateTime.Parse(_dictionary["датаСобрания"].ToString());
                AssemblyDocBegin = DateTime.Parse(_dictionary["началоОзнакомленияСМатериалами"].ToString());
                AssemblyDocEnd = DateTime.Parse(_dictionary["окончаниеОзнакомленияСМатериалами"].ToString());
                AssemblyRegBegin = DateTime.Parse(_dictionary["началоРегистрации"].ToString());
                AssemblyRegEnd = DateTime.Parse(_dictionary["окончаниеРегистрации"].ToString());
                // статусСобрания is a nested object. bool.Parse of ToString accepts either a JSON
                // boolean or a "true"/"false" string in any letter case.
                _assemblyRow.done = bool.Parse(((Dictionary<string, object>)_dictionary["статусСобрания"])["собраниеПроведено"].ToString());
                _assemblyRow.incomplete = bool.Parse(((Dictionary<string, object>)_dictionary["статусСобрания"])["собраниеНеСостоялось"].ToString());
                var assemblyPropertyGuid = new Guid(_dictionary["idСобрания"].ToString());
                // The id column is written only when it differs, so a matching id leaves that
                // column untouched.
                if (_assemblyRow.assembly_id != assemblyPropertyGuid) _assemblyRow.assembly_id = assemblyPropertyGuid;
                // Stored last, so the column holds the input text itself and not the reserialized
                // dictionary the date setters produced.
                _assemblyRow.json = value;
            }
        }

        public string номерСообщенияОРезультатахЕФРСБ
        {
            get
            {
                // The dictionary indexer throws when the key is absent, so the null check covers
                // only a present key with a null value. An empty string is returned as is, whereas
                // the two date properties below turn it into null.
                if (_dictionary != null && _dictionary["номерСообщенияОРезультатахЕФРСБ"] != null)
                {
                    return _dictionary["номерСообщенияОРезультатахЕФРСБ"].ToString();
                }
                else
                {
                    return null;
                }
            }
        }

        public string датаПубликацииРезультатовЕФРСБ
        {
            get
            {
                // Returns null for an absent dictionary, a null value or an empty string; any
                // other value comes back as its ToString text.
                if (_dictionary != null && _dictionary["датаПубликацииРезультатовЕФРСБ"] != null && _dictionary["датаПубликацииРезультатовЕФРСБ"].ToString() != string.Empty)
                {
                    return _dictionary["датаПубликацииРезультатовЕФРСБ"].ToString();
                }
                else
                {
                    return null;
                }
            }
        }

        public string датаПубликацииЕФРСБ
        {
            get
            {
                if (_dictionary != null && _dictionary["датаПубликацииЕФРСБ"] != null && _dictionary["датаПубликацииЕФРСБ"].ToString() != string.Empty)
                {
                    return _dictionary["датаПубликацииЕФРСБ"].ToString();
                }
                else
                {
                    return null;
                }
            }
        }

        public string номерСообщенияЕФРСБ
        {
            get
            {
                if (_dictionary != null && _dictionary["номерСообщенияЕФРСБ"] != null)
                {
                    return _dictionary["номерСообщенияЕФРСБ"].ToString();
                }
                else
                {
                    return null;
                }
            }
        }

        public DateTime AssemblyDate
        {
            // A null column yields default(DateTime), which is midnight on 1 January of year 1.
            // The four window getters below have no such fallback and throw on a null column, so
            // their values must be set before they are read.
            get { return _assemblyRow.Isassembly_dateNull() ? default(DateTime) : _assemblyRow.assembly_date; }
            set
            {
                // Writes three places in one step: the column, the dictionary entry, and the whole
                // json text reserialized from the dictionary. Any other pending dictionary
                // changes, such as list numbers written by SetQuestionSortNumber, are saved along
                // with it.
                _assemblyRow.assembly_date = value;
                _dictionary["датаСобрания"] = _assemblyRow.assembly_date;
                _assemblyRow.json = _ser.Serialize(_dictionary);
            }
        }

        public DateTime AssemblyDocBegin
        {
            // The constructor nulls this column for a new meeting, so reading it before it is set
            // throws from the typed accessor.
            get { return _assemblyRow.assembly_doc_begin; }
            set
            {
                _assemblyRow.assembly_doc_begin = value;
                _dictionary["началоОзнакомленияСМатериалами"] = _assemblyRow.assembly_doc_begin;
                _assemblyRow.json = _ser.Serialize(_dictionary);
            }
        }
        public DateTime AssemblyDocEnd
        {
            get { return _assemblyRow.assembly_doc_end; }
            set
            {
                _assemblyRow.assembly_doc_end = value;
                _dictionary["окончаниеОзнакомленияСМатериалами"] = _assemblyRow.assembly_doc_end;
                _assemblyRow.json = _ser.Serialize(_dictionary);
            }
        }
        public DateTime AssemblyRegBegin
        {
            // The registration window appears only in GetMessageAgenda; the absentee notice does
            // not read it.
            get { return _assemblyRow.assembly_reg_begin; }
            set
            {
                _assemblyRow.assembly_reg_begin = value;
                _dictionary["началоРегистрации"] = _assemblyRow.assembly_reg_begin;
                _assemblyRow.json = _ser.Serialize(_dictionary);
            }
        }
        public DateTime AssemblyRegEnd
        {
            get { return _assemblyRow.assembly_reg_end; }
            set
            {
                _assemblyRow.assembly_reg_end = value;
                _dictionary["окончаниеРегистрации"] = _assemblyRow.assembly_reg_end;
                _assemblyRow.json = _ser.Serialize(_dictionary);
            }
        }
        /// <summary>
        /// This value is copied into every participant and representative that this adapter builds
        /// from the JSON.
        /// </summary>
        public Guid ManProcId
        {
            get
            {
                return this._assemblyRow.manproc_id;
            }
            set
            {
                this._assemblyRow.manproc_id = value;
            }
        }

        public AssemblyType Type
        {
            // Stored as an int column and cast to AssemblyType both ways; no range check is made.
            get { return (AssemblyType)_assemblyRow.type; }
            set { _assemblyRow.type = (int)value; }
        }

        public AddressModel АдресСобрания
        {
            get
            {
                // Reserializes the nested dictionary with JavaScriptSerializer and deserializes
                // that text with Newtonsoft to turn it into a typed AddressModel. The JSON key
                // names must therefore match AddressModel's members, and a missing адресСобрания
                // key throws.
                string dict = _ser.Serialize(_dictionary["адресСобрания"]);
                return Newtonsoft.Json.JsonConvert.DeserializeObject<AddressModel>(dict);
            }
        }

        public AddressModel АдресОзнакомленияСМатериалами
        {
            get
            {
                string dict = _ser.Serialize(_dictionary["адресОзнакомленияСМатериалами"]);
                return Newtonsoft.Json.JsonConvert.DeserializeObject<AddressModel>(dict);
            }
        }

        public List<AgendaItem> ОсновныеВопросы
        {
            // Every read rebuilds the list from the dictionary, so each call returns new
            // AgendaItem objects; changes made to them are not written back to the JSON.
            get { return GetQuestionList("основныеВопросы"); }

        }

        public List<AgendaItem> ДополнительныеВопросы
        {
            get { return GetQuestionList("дополнительныеВопросы"); }
        }

        public List<AgendaItem> Заявки
        {
            get { return GetQuestionList("заявки"); }
        }

        public List<AgendaItem> Вопросы
        {
            // Returns main questions, then additional questions, then requests, each group
            // numbered as GetQuestionList describes.
            get { return GetQuestionList(); }
        }
    
        public AssemblyRepresentativeDS Участники
        {
            // Builds a representative dataset that is not saved, from registered entries in the
            // order creditors, representatives, SRO, others. AddRepresentative drops a row whose
            // id is already in the table, so an id that appears twice yields one row.
            get
            {
                var dict = (Dictionary<string, object>)_dictionary["участники"];
                var representativeDS = new AssemblyRepresentativeDS();
                foreach (var creditor in ((IList)dict["кредиторы"]))
                {
                    var crData = (Dictionary<string, object>)creditor;
                    // The direct bool cast requires зарегистрирован to be a real JSON boolean; a
                    // string value throws InvalidCastException.
                    if (!(bool)crData["зарегистрирован"]) continue;

                    AddRepresentative(ManProcId, crData, representativeDS);
                }
                foreach (var representative in ((IList)dict["представители"]))
                {
                    var rep = (Dictionary<string, object>)representative;
                    if ((bool)rep["зарегистрирован"])
                        AddRepresentative(ManProcId, rep, representativeDS);
                }
                var SRO = (Dictionary<string, object>)dict["СРО"];
                // Short-circuit order matters: the empty-id test runs before new Guid, which would
                // throw on an empty string. A malformed id still throws FormatException, and an
                // all-empty Guid skips the SRO.
                if ((SRO.Count > 0 && (string)SRO["id"] != string.Empty) && new Guid((string)SRO["id"]) != Guid.Empty)
                {
                    if ((bool)SRO["зарегистрирован"])
                        AddRepresentative(ManProcId, (Dictionary<string, object>)dict["СРО"], representativeDS);
                }
                foreach (Dictionary<string, object> representative in ((IList)dict["иные"]))
                {
                    if ((bool)representative["зарегистрирован"])
                        AddRepresentative(ManProcId, representative, representativeDS);
                }

                return representativeDS;
            }
        }

        public List<AssemblyParticipant> AssemblyParticipantList
        {
            // Works in two passes over the JSON. The first pass totals claim sums; the second
            // builds participants, whose shares AddAssemblyParticipant computes from those totals,
            // so the totals must be complete first. As a side effect it leaves the four public
            // totals set, which AssemblyParticipantNotRegisteredList relies on.
            get
            {
                try
                {
                    // Reset on every read so that repeated reads do not add onto the previous
                    // totals.
                    AssemblyParticipantClaimSum = 0;
                    AssemblyPresentParticipantClaimSum = 0;
                    AssemblyParticipantUnsecuredClaimSum = 0;
                    AssemblyPresentParticipantUnsecuredClaimSum = 0;

                    var dict = (Dictionary<string, object>)_dictionary["участники"];
                    var listAssemblyParticipants = new List<AssemblyParticipant>();

                    foreach (var creditor in ((IList)dict["кредиторы"]))
                    {
                        var crData = (Dictionary<string, object>)creditor;

                        try
                        {
                            // Only creditors with правоГолоса count toward the totals;
                            // representatives, the SRO and others are never added.
                            if ((bool)crData["правоГолоса"])
                            {
                                var claims = (Dictionary<string, object>)crData["требованияСумма"];

                                if (claims["неЗалоговаяСумма"] != null)
                                {
                                    // Example: creditor A votes, is registered and has 100
                                    // unsecured and 50 secured; creditor B votes, is not
                                    // registered and has 300 unsecured. The totals become all =
                                    // 450, unsecured = 400, present = 150 and present unsecured =
                                    // 100. A value that does not parse counts as 0.
                                    decimal claimSum = decimal.TryParse(claims["неЗалоговаяСумма"].ToString(), out claimSum) ? claimSum : 0;
                                    AssemblyParticipantClaimSum += claimSum;
                                    AssemblyParticipantUnsecuredClaimSum += claimSum;

                                    if ((bool)crData["зарегистрирован"])
                                    {
                                        AssemblyPresentParticipantClaimSum += claimSum;
                                        AssemblyPresentParticipantUnsecuredClaimSum += claimSum;
                                    }
                                }
                                // The secured part is added to the all and present totals only,
                                // never to the two unsecured totals.
                                if (claims["залоговаяСумма"] != null)
                                {
                                    decimal claimPawnSum = decimal.TryParse(claims["залоговаяСумма"].ToString(), out decimal pawnSum) ? pawnSum : 0;
                                    AssemblyParticipantClaimSum += claimPawnSum;
                                    if ((bool)crData["зарегистрирован"])
                                        AssemblyPresentParticipantClaimSum += claimPawnSum;
                                }
                            }
                        }
                        catch (Exception ex)
                        {
                            // Any failure for a creditor, such as a missing key or a non-boolean
                            // flag, is wrapped here, and the outer catch wraps it once more.
                            throw new Exception("Ошибка при подсчёте суммы требований зарегистрированных участников", ex);
                        }
                    }

                    // Second pass: only registered entries become participants, in the order
                    // creditors, representatives, SRO, others.
                    foreach (var creditor in ((IList)dict["кредиторы"]))
                    {
                        var crData = (Dictionary<string, object>)creditor;

                        
                        if ((bool)crData["зарегистрирован"])
                            AddAssemblyParticipant(ManProcId, crData, listAssemblyParticipants);
                    }
                    foreach (var representative in ((IList)dict["представители"]))
                    {
                        var rep = (Dictionary<string, object>)representative;
                        if ((bool)rep["зарегистрирован"])
                            AddAssemblyParticipant(ManProcId, rep, listAssemblyParticipants);
                    }
                    var SRO = (Dictionary<string, object>)dict["СРО"];
                    // Here the SRO entry is taken whenever its dictionary is non-empty and
                    // registered, without the id checks used in Участники; AddAssemblyParticipant
                    // then parses its id with new Guid.
                    if (SRO.Count > 0)
                    {
                        if ((bool)SRO["зарегистрирован"])
                            AddAssemblyParticipant(ManProcId, SRO, listAssemblyParticipants);
                    }
                    foreach (Dictionary<string, object> representative in ((IList)dict["иные"]))
                    {
                        if ((bool)representative["зарегистрирован"])
                            AddAssemblyParticipant(ManProcId, representative, listAssemblyParticipants);

                    }

                    // Numbering runs after all groups are added, so NumberInclude and
                    // NumberNotInclude count across the groups in the order they were added.
                    listAssemblyParticipants = NumberParticipants(listAssemblyParticipants);

                    return listAssemblyParticipants;
                }
                catch (Exception ex)
                {
                    throw new Exception("Ошибка при получении участников собрания", ex);
                }

            }
        }
        /// <summary>Whether the meeting is held in absentia (absentee or electronic voting).</summary>
        public bool IsAbsentee
        {
            // A null column reads as false.
            get { return !_assemblyRow.Isis_absenteeNull() && _assemblyRow.is_absentee; }
            set { _assemblyRow.is_absentee = value; }
        }

        /// <summary>The results of an absentee meeting (the page's ViewResult) as JSON, kept apart from Json.</summary>
        public string JsonParametersForAbsenteeAssembly
        {
            // A null column reads as null; the value is stored separately from the main Json
            // document.
            get { return _assemblyRow.Isabsentee_jsonNull() ? null : _assemblyRow.absentee_json; }
            set { _assemblyRow.absentee_json = value; }
        }

        /// <summary>
        /// The participants that did not register (creditors, representatives, the SRO, others, in
        /// that order), numbered like AssemblyParticipantList, whose claim totals their shares use.
        /// </summary>
        public List<AssemblyParticipant> AssemblyParticipantNotRegisteredList
        {
            get
            {
                // The list itself is not used; reading it recomputes the four claim totals that
                // AddAssemblyParticipant divides by. Without this read, the shares would use
                // whatever totals were left from an earlier read, or zero.
                var registered = AssemblyParticipantList;
                var dict = (Dictionary<string, object>)_dictionary["участники"];
                // Collects the four groups in the same order as AssemblyParticipantList. The SRO
                // is included whenever its dictionary is non-empty.
                var participants = ((IList)dict["кредиторы"]).Cast<Dictionary<string, object>>().Concat(((IList)dict["представители"]).Cast<Dictionary<string, object>>()).ToList();
                var SRO = (Dictionary<string, object>)dict["СРО"];
                if (SRO.Count > 0) participants.Add(SRO);
                participants.AddRange(((IList)dict["иные"]).Cast<Dictionary<string, object>>());
                var list = new List<AssemblyParticipant>();
                // Only unregistered entries are kept; NumberParticipants then numbers this list on
                // its own, starting from 1 in each counter.
                foreach (var participant in participants.Where(p => !(bool)p["зарегистрирован"]))
                    AddAssemblyParticipant(ManProcId, participant, list);
                return NumberParticipants(list);
            }
        }
        /// <summary>
        /// These totals are publicly settable, but each read of AssemblyParticipantList overwrites
        /// all four.
        /// </summary>
        public decimal AssemblyParticipantClaimSum { get => claimSum; set => claimSum = value; }
        public decimal AssemblyPresentParticipantClaimSum { get => presentClaimSum; set => presentClaimSum = value; }
        public decimal AssemblyParticipantUnsecuredClaimSum { get => claimUnsecuredSum; set => claimUnsecuredSum = value; }
        public decimal AssemblyPresentParticipantUnsecuredClaimSum { get => presentClaimUnsecuredSum; set => presentClaimUnsecuredSum = value; }

        /// <summary>
        /// Adds both the secured and unsecured sums of every participant in the list, whatever
        /// their vote right or registration. Example: participants with 100 + 50 and 300 + 0 give
        /// 450.
        /// </summary>
        public decimal GetClaimSumAssemblyParticipant(List<AssemblyParticipant> listAssemblyParticipants)
        {
            decimal claimSum = 0;
            foreach (AssemblyParticipant participant in listAssemblyParticipants)
            {
                claimSum += participant.ClaimPawnSum;
                claimSum += participant.ClaimSum;
            }

            return claimSum;
        }

        public decimal GetClaimSumAssemblyParticipantWithVote()
        {
            return 0;
        }

        public decimal GetClaimSumAssemblyParticipantWithoutVote()
        {
            return 0;
        }

        #endregion

        #region Methods

        private void AddAssemblyParticipant( Guid manProcId , Dictionary<string, object> участник, List<AssemblyParticipant> listAssemblyParticipants)
        {
            // Maps one participant dictionary to an AssemblyParticipant. The keys id,
            // наименованиеУчастника, зарегистрирован, ФИОПредставителя, реквизитыДокумента, адрес,
            // паспортныеДанные and статус are required and cast directly; правоГолоса and
            // требованияСумма are optional. Any failure is wrapped in a BOException.
            try
            {
                var assemblyParticipant = new AssemblyParticipant();
                assemblyParticipant.ID = new Guid((string)участник["id"]);
                assemblyParticipant.Name = (string)участник["наименованиеУчастника"];
                assemblyParticipant.Registred = (bool)участник["зарегистрирован"];
                assemblyParticipant.RepresentativeName = (string)участник["ФИОПредставителя"];
                assemblyParticipant.Document = (string)участник["реквизитыДокумента"];
                assemblyParticipant.CanVote = участник.ContainsKey("правоГолоса") && (bool)участник["правоГолоса"];
                assemblyParticipant.ClaimSum = 0;
                assemblyParticipant.ClaimPawnSum = 0;
                decimal allClaimSum = 0;
                // Only the nested-object form of требованияСумма is read: a value whose text
                // parses as a decimal skips this block, leaving both sums and allClaimSum at 0.
                if (участник.ContainsKey("требованияСумма") && участник["требованияСумма"] != null) {
                    if (!decimal.TryParse(участник["требованияСумма"].ToString(), out decimal param))
                    {
                        var claims = (Dictionary<string, object>)участник["требованияСумма"];

                        // Within the nested object, a null or unparsable amount leaves that part
                        // at 0.
                        if (claims["неЗалоговаяСумма"] != null)
                            assemblyParticipant.ClaimSum = decimal.TryParse(claims["неЗалоговаяСумма"].ToString(), out decimal claimSum) ? claimSum : 0;
                        if (claims["залоговаяСумма"] != null)
                            assemblyParticipant.ClaimPawnSum = decimal.TryParse(claims["залоговаяСумма"].ToString(), out decimal claimSum) ? claimSum : 0;

                        allClaimSum = assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum;
                    }
                }

                // Shares are fractions, not percentages. Continuing the AssemblyParticipantList
                // example, creditor A (150 in all, 100 unsecured) gets 150/450 ≈ 0.333, 150/150 =
                // 1, 100/400 = 0.25 and 100/100 = 1. A zero total gives a share of 0 instead of
                // dividing by zero.
                assemblyParticipant.VotePercent = AssemblyParticipantClaimSum > 0 ? allClaimSum / AssemblyParticipantClaimSum : 0;
                assemblyParticipant.PresentVotePercent = AssemblyPresentParticipantClaimSum > 0 ? allClaimSum / AssemblyPresentParticipantClaimSum : 0;
                assemblyParticipant.VoteUnsecuredPercent = AssemblyParticipantUnsecuredClaimSum > 0 ? assemblyParticipant.ClaimSum / AssemblyParticipantUnsecuredClaimSum : 0;
                assemblyParticipant.PresentVoteUnsecuredPercent = AssemblyPresentParticipantUnsecuredClaimSum > 0 ? assemblyParticipant.ClaimSum / AssemblyPresentParticipantUnsecuredClaimSum : 0;

                var address = (IDictionary<string, object>)участник["адрес"];
                assemblyParticipant.Address = (string)address["полныйАдрес"];
                var passportData = (IDictionary<string, object>)участник["паспортныеДанные"];
                var serial = (string)passportData["серия"];
                var number = (string)passportData["номер"];
                var issued = (string)passportData["выдан"];

                // Passport text is filled only when series, number and issuer are all non-empty,
                // for example "12 34, 567890, issued by X"; otherwise it is left as an empty
                // string.
                if (!string.IsNullOrEmpty(serial) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
                {
                    assemblyParticipant.PassportData = string.Format("{0}, {1}, {2}", serial, number, issued);
                }
                else
                {
                    assemblyParticipant.PassportData = "";
                }

                // Long status names become the short forms from GetRepresentativeStatus; an
                // unknown status becomes an empty string.
                assemblyParticipant.Status = GetRepresentativeStatus((string)участник["статус"]);
                assemblyParticipant.ManProcID = manProcId;

                listAssemblyParticipants.Add(assemblyParticipant);
            }
            catch (Exception ex)
            {
                throw new BOException("Ошибка при добавлении участников собрания", ex);
            }
        }

        /// <summary>
        /// Builds the notice for an in-person meeting: the court foundation, the debtor's name, the
        /// meeting's time and place, the agenda, the registration window and the document-review
        /// terms. All five date getters are read, so each of those columns must be set.
        /// </summary>
        public string GetMessageAgenda(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            var result = new StringBuilder();
            var strVs = string.Empty;
            // Lower-casing lets either letter case of the short name match. Any other short name
            // leaves strVs empty, and the sentence is built without a role.
            switch (managerProc.p_shortname.ToLower())
            {
                case "кп":
                case "од":
                    strVs = "конкурсный управляющий";
                    break;
                case "н":
                    strVs = "временный управляющий";
                    break;
                case "ву":
                    strVs = "внешний управляющий";
                    break;
                case "рд":
                case "ри":
                    strVs = "финансовый управляющий";
                    break;
            }

            result.Append(ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false));
            result.Append(" Настоящим " + strVs + " уведомляет о проведении собрания кредиторов " + StringUtils.GetTextToPadezh(deptor.name, Padezh.rp) + ". ");

            // The hour is written without padding and the minute is padded to two digits, so 9:05
            // becomes "9 часов 05 минут". ToShortDateString follows the current culture.
            result.Append("Собрание кредиторов состоится " + AssemblyDate.ToShortDateString() + "г. в " + AssemblyDate.Hour + " часов "
                + AssemblyDate.Minute.ToString().PadLeft(2, '0') + " минут по местному времени"
                + " по адресу: " + GetPostAddress(АдресСобрания.полныйАдрес) + ", со следующей повесткой дня: " + Environment.NewLine);
            
            // The mobile phone wins; the landline is used only when there is no mobile number, and
            // the underscore placeholder remains when both are null.
            var phone = "________";
            if (!manager.IscelphoneNull()) phone = (string)manager.celphone;
            if (manager.IscelphoneNull() && !manager.IsphoneNull()) phone = (string)manager.phone;

            // The document-review period is built from AssemblyDocBegin's date, runs to the
            // meeting date, and uses the daily hours of AssemblyDocBegin and AssemblyDocEnd.
            // AssemblyDocEnd's date is not printed.
            result.Append(GetAgendaText()
                + "Начало регистрации участников собрания кредиторов: "
                + AssemblyRegBegin.ToShortDateString() + "г. в " + AssemblyRegBegin.Hour + " часов "
                + AssemblyRegBegin.Minute.ToString().PadLeft(2, '0') + " минут по местному времени."
                + " Окончание регистрации участников собрания кредиторов: "
                + AssemblyRegEnd.ToShortDateString() + "г. в " + AssemblyRegEnd.Hour + " часов "
                + AssemblyRegEnd.Minute.ToString().PadLeft(2, '0') + " минут по местному времени. "
                + "Для участия в собрании необходимо иметь при себе паспорт или иной документ, удостоверяющий личность, надлежаще оформленную доверенность либо иной документ, подтверждающий полномочия на участие в собрании кредиторов. "
                + "С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c "
                + AssemblyDocBegin.ToShortDateString() + "г. и до даты проведения собрания кредиторов включительно, по адресу: "
                + GetPostAddress(АдресОзнакомленияСМатериалами.полныйАдрес) + ", с " + AssemblyDocBegin.Hour + " часов "
                + AssemblyDocBegin.Minute.ToString().PadLeft(2, '0') + " минут до "
                + AssemblyDocEnd.Hour + " часов "
                + AssemblyDocEnd.Minute.ToString().PadLeft(2, '0')
                + " минут по местному времени (кроме субботы, воскресенья и нерабочих праздничных дней), предварительно согласовав дату и время ознакомления по телефону: "
                + phone + ". ");

            return result.ToString();
        }

        /// <summary>
        /// Builds the notice of a meeting held in absentia (a citizen debtor's, so by the financial
        /// manager): the court foundation, the agenda, where and until when the ballots are taken
        /// (the meeting's date), and where the documents can be reviewed from.
        /// </summary>
        public string GetMessageAgendaForAbsent(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            var result = new StringBuilder();
            result.Append(ManagerProcedureBO.GetLongFoundation(managerProc.manproc_id, deptor.deptor_id, manager.manager_id, false));
            result.Append(" Настоящим финансовый управляющий уведомляет о проведении собрания кредиторов " + StringUtils.GetTextToPadezh(deptor.name, Padezh.rp)
                + " в форме заочного голосования со следующей повесткой дня: " + Environment.NewLine);
            // AssemblyDate is used here as the deadline for ballots, and only the start date of
            // document review is printed; neither the registration window nor AssemblyDocEnd is
            // read.
            result.Append(GetAgendaText()
                + "Бюллетени для голосования принимаются по адресу: " + GetPostAddress(АдресСобрания.полныйАдрес) + " до "
                + AssemblyDate.ToShortDateString() + "г. " + AssemblyDate.Hour + " часов " + AssemblyDate.Minute.ToString().PadLeft(2, '0') + " минут по местному времени. "
                + "С документами, представляемыми к собранию кредиторов, можно ознакомиться, начиная c " + AssemblyDocBegin.ToShortDateString()
                + "г., по адресу: " + GetPostAddress(АдресОзнакомленияСМатериалами.полныйАдрес) + ". ");
            return result.ToString();
        }

        private string GetPostAddress(string fullAddress)
        {
            // Null or empty input gives an empty string rather than reaching Regex.Replace.
            if (string.IsNullOrEmpty(fullAddress)) return string.Empty;
            var replaceString = string.Empty;
            // Removes every six digits that are followed by a comma and whitespace, wherever they
            // occur, so "123456, City, Street 1" becomes "City, Street 1".
            return Regex.Replace(fullAddress, @"\d{6}\,\s", replaceString);
        }

        /// <summary>
        /// Numbers only the main questions marked включенВповестку, with consecutive numbers that
        /// skip excluded ones: flags true, false, true give "1. A" and "2. C". Additional questions
        /// and requests are left out, and each line ends with a line break.
        /// </summary>
        public string GetAgendaText()
        {
            var sb = new StringBuilder();

            var mainQuestions = ОсновныеВопросы;

            var numListItem = 0;
            for (var i = 0; i < mainQuestions.Count; i++)
            {
                if (!mainQuestions[i].включенВповестку) continue;
                sb.AppendLine((numListItem + 1) + ". " + mainQuestions[i].названиеВопроса);
                numListItem++;

            }
            return sb.ToString();

        }

        /// <summary>
        /// Builds the notice of meeting results: the court foundation, the debtor and manager with
        /// their SRO details, and then either the decisions taken or the statement that the meeting
        /// did not take place. Every missing value is replaced by an underscore placeholder of
        /// fixed length.
        /// </summary>
        public string GetMessageCredClaimResult(ManagerProcedureDS.ManagerProcedureRow managerProc, ManagerDS.ManagerRow manager, DeptorDS.DeptorRow deptor)
        {
            var result = new StringBuilder();


            // Appends nothing when the court contact is not found, so the text then starts
            // directly with the debtor details.
            GetFoundation(managerProc, result);
            var dName = deptor.IsnameNull() ? "____________" : deptor.name;
            var dOgrn = deptor.IsogrnNull() ? "________________" : deptor.ogrn;
            var dInn = deptor.IsinnNull() ? "____________" : deptor.inn;
            var dAddress = "____________";
            // The placeholder stays only when all four address parts are null; if any one is
            // present, StringUtils.Address builds the address from the parts given.
            if (!(deptor.Isa_addressNull() && deptor.Ispost_indexNull() && deptor.Isregion1Null() && deptor.IscityNull()))
                dAddress = StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.OnlyCity);

            var mName = "____________";
            if (!(manager.IsfirstnameNull() && manager.IsmiddlenameNull() && manager.IslastnameNull()))
                mName = StringUtils.FullName(manager.firstname, manager.middlename, manager.lastname);
            var mInn = manager.IsinnNull() ? "____________" : manager.inn;
            var mSnils = manager.IssnilsNull() ? "________________" : manager.snils;
            var mAddress = manager.Isc_addressNull() ? "____________" : manager.c_address;
            string mSroShortName;
            // The SRO name comes from shortsro; failing that, from memberof declined with
            // Padezh.rp; failing both, the placeholder is used.
            if (manager.IsshortsroNull())
                mSroShortName = manager.IsmemberofNull() ? "____________" : StringUtils.GetTextToPadezh(manager.memberof, Padezh.rp);
            else
                mSroShortName = manager.shortsro;
            var mSroOgrn = manager.Issro_ogrnNull() ? "________________" : manager.sro_ogrn;
            var mSroInn = manager.Issro_innNull() ? "____________" : manager.sro_inn;
            var mSroAddress = manager.Issro_addressNull() ? "____________" : manager.sro_address;

            var date = _assemblyRow.Isassembly_dateNull() ? "____________" : _assemblyRow.assembly_date.ToShortDateString();

            // Two forms of the individual debtor's name are built from the first, middle and last
            // names, each defaulting to empty: one declined with Padezh.im and one with Padezh.rp.
            var correctIp = StringUtils.GetTextToPadezh(StringUtils.FullName(ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty), ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty),
                                ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.im);
            var nameIpRMa = StringUtils.GetTextToPadezh(StringUtils.FullName(ManagerProcedureBO.CheckDBNull(deptor, "first_name", string.Empty), ManagerProcedureBO.CheckDBNull(deptor, "middle_name", string.Empty),
                                ManagerProcedureBO.CheckDBNull(deptor, "last_name", string.Empty)), Padezh.rp);
            string isDataIp;
            // These comparisons are case-sensitive, unlike the ToLower switch in GetMessageAgenda.
            // РИ uses the Padezh.im form and РД the Padezh.rp form, and an empty result becomes
            // the placeholder.
            if (managerProc.p_shortname.Equals("РД") || managerProc.p_shortname.Equals("РИ"))
            {
                if (managerProc.p_shortname.Equals("РИ"))
                {
                    dName = correctIp;
                }
                if (managerProc.p_shortname.Equals("РД"))
                {
                    dName = nameIpRMa;
                }

                if (dName == string.Empty)
                    dName = "____________";

                string addressIp;
                // When all four registration address parts are empty strings, region2 is used as
                // the place of actual residence. These columns are read through typed accessors,
                // so for РД and РИ they must not be null.
                if (deptor.post_index == string.Empty && deptor.region1 == string.Empty && deptor.city == string.Empty && deptor.a_address == string.Empty)
                    addressIp = ", фактическое место жительства: " + deptor.region2;
                else
                    addressIp = ", адрес регистрации по месту жительства: " + StringUtils.Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.OnlyCity);

                // The unqualified CheckDBNull resolves through the using static import of
                // ManagerProcedureBO and substitutes a placeholder for each null column.
                isDataIp = dName + " (дата рождения: " + CheckDBNull(deptor, "date_birth", "____________") + " г., место рождения: " + CheckDBNull(deptor, "place_birth", "____________") +
                           ", СНИЛС " + CheckDBNull(deptor, "snils", "________________") + ", ИНН " + CheckDBNull(deptor, "inn", "____________") + addressIp + ") ";
            }
            else
            {
                isDataIp = dName + " (ОГРН " + dOgrn + ", ИНН " + dInn + ", адрес: " + dAddress + ") ";
            }
            string typeProc;
            string appointed;
            string nameProc;
            string runProc;
            string UnamePad = " ";

            // Wording is chosen by short name: ВУ/ВУс, Н/Нс, РД, РИ, ОД, with any other name
            // getting the bankruptcy-proceedings wording. Only the first three set UnamePad to " в
            // отношении "; the rest keep a single space.
            if (managerProc.p_shortname.Equals("ВУ") || managerProc.p_shortname.Equals("ВУс"))
            {
                typeProc = "введена процедура внешнего управления. ";
                appointed = "Внешним управляющим утвержден ";
                nameProc = "внешнему управляющему";
                runProc = "внешний управляющий";
                UnamePad = " в отношении ";
            }
            else if (managerProc.p_shortname.Equals("Н") || managerProc.p_shortname.Equals("Нс"))
            {
                typeProc = "введена процедура наблюдения. ";
                appointed = "Временным управляющим утвержден ";
                nameProc = "временному управляющему";
                runProc = "временный управляющий";
                UnamePad = " в отношении ";
            }
            else if (managerProc.p_shortname.Equals("РД"))
            {
                typeProc = "введена процедура реструктуризации долгов. ";
                appointed = "Финансовым управляющим утвержден ";
                nameProc = "финансовому управляющему";
                runProc = "финансовый управляющий";
                UnamePad = " в отношении ";
            }
            else if (managerProc.p_shortname.Equals("РИ"))
            {
                // sex equal to 0 selects the "признана несостоятельной" wording; any other value
                // selects "признан несостоятельным".
                typeProc = deptor.sex == 0 ? "признана несостоятельной (банкротом) и введена процедура реализации имущества гражданина. " : "признан несостоятельным (банкротом) и введена процедура реализации имущества гражданина. ";
                appointed = "Финансовым управляющим утвержден ";
                nameProc = "финансовому управляющему";
                runProc = "финансовый управляющий";
            }
            else if (managerProc.p_shortname.Equals("ОД"))
            {
                typeProc = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. ";
                appointed = "Конкурсным управляющим утвержден ";
                nameProc = "конкурсному управляющему";
                runProc = "конкурсный управляющий";
            }
            else
            {
                typeProc = "признано несостоятельным (банкротом), открыто конкурсное производство. ";
                appointed = "Конкурсным управляющим утвержден ";
                nameProc = "конкурсному управляющему";
                runProc = "конкурсный управляющий";
            }

            var messageStr = UnamePad + isDataIp + typeProc + appointed + mName + " (ИНН " + mInn +
                             ", СНИЛС " + mSnils + ", адрес для направления корреспонденции " + nameProc + ": " + mAddress + ") - член " + mSroShortName + " (ОГРН " + mSroOgrn +
                             ", ИНН " + mSroInn + ", адрес: " + mSroAddress + "). Настоящим " + runProc + " сообщает, что ";

            // Done alone decides both the grammatical form here and which ending follows; the
            // Incomplete flag is not consulted. A meeting not done is always reported as failing
            // for lack of quorum.
            messageStr += Done ? "собранием кредиторов " : "собрание кредиторов ";
            if (managerProc.p_shortname.Equals("РИ") || managerProc.p_shortname.Equals("РД"))
            {
                // For both РИ and РД the name is reset to the Padezh.rp form here, even though for
                // РИ the opening used the Padezh.im form.
                dName = nameIpRMa;
            }
            messageStr += dName + ", ";
            if (Done)
                messageStr += "состоявшимся " + date + "г., приняты следующие решения: " + Environment.NewLine + GetNumeratedAgendaText();
            else
                messageStr += "назначенное на " + date + "г., признано несостоявшимся из-за отсутствия кворума.";
            result.Append(messageStr);

            return result.ToString();
        }

        public string GetNumeratedAgendaText()
        {
            var sb = new StringBuilder();
            var mainQuestions = ОсновныеВопросы;
            var requestQuestions = Заявки;
            var additionalQuestions = ДополнительныеВопросы;
            var NumListItem = 1;
            foreach (AgendaItem major in mainQuestions)
            {
                if (!major.включенВповестку) continue;
                sb.AppendLine(string.Format("{0}. {1}", NumListItem, major.принятоеРешение));
                NumListItem++;
            }
            foreach (AgendaItem request in requestQuestions)
            {
                sb.AppendLine(string.Format("{0}. {1}", NumListItem, request.принятоеРешение));
                NumListItem++;
            }
            foreach (AgendaItem additional in additionalQuestions)
            {
                if (!additional.включенВповестку) continue;
                sb.AppendLine(string.Format("{0}. {1}", NumListItem, additional.принятоеРешение));
                NumListItem++;
            }
            return sb.ToString();
        }

        public void GetFoundation(ManagerProcedureDS.ManagerProcedureRow managerProc, StringBuilder foundation, bool isByBeginFoundation = true)
        {
            ManagerProcedureDS.ManagerProcedureRow row = managerProc;
            // When isByBeginFoundation is false and appointFoundation is true, nothing is
            // appended.
            if (!isByBeginFoundation && row.appointFoundation) return;

            ContactDS ds = ContactBO.GetById(row.contact_id);
            if (ds.Contact.Count > 0)
            {
                if (!row.beginFoundation && isByBeginFoundation)
                {
                    // "Решением" is used only when beginFoundation is false and
                    // isByBeginFoundation is true; every other combination uses "Определением".
                    foundation.Append("Решением ");
                }
                else
                {
                    foundation.Append("Определением ");
                }

                if (!ds.Contact[0].IslastnameNull())
                {
                    var morpher = new Склонятель();
                    // The contact's last name is declined with Padezh.rp and then passed to
                    // Склонятель, whose Родительный form is used after "Арбитражнога" is replaced
                    // with "Арбитражного".
                    IСклоняемое declinable = morpher.Проанализировать(StringUtils.GetTextToPadezh(ds.Contact[0].lastname, Padezh.rp));
                    foundation.Append(declinable.Родительный.Replace("Арбитражнога", "Арбитражного")).Append(" ");
                }


                foundation.Append("от ");
                foundation.Append(row.procedure_start.ToShortDateString()).Append("г. ");
                foundation.Append("по делу ");
                // "№ " is prefixed only when the case number does not already contain that sign.
                if (row.verdict_def_id.IndexOf("№") == -1)
                {
                    foundation.Append("№ ");
                }

                foundation.Append(row.verdict_def_id);
            }



        }


        /// <summary>
        /// Добавление представителя, зарегистрировшегося на собрании
        /// </summary>
        /// <param name="manProcID">ИД процедуры</param>
        /// <param name="reprData">изменяемые данные</param>
        public static void AddRepresentative(Guid manProcID, IDictionary<string, object> reprData)
        {
            // Because the dataset is new, the duplicate-id check in the private overload never
            // skips the row, so each call creates exactly one representative.
            var ds = new AssemblyRepresentativeDS();

            AddRepresentative(manProcID, reprData, ds);

            AssemblyRepresentativeBO.Create(ds);
        }

        /// <summary>
        /// Редактирует данные представителя
        /// </summary>
        /// <param name="manProcID">ИД процедуры</param>
        /// <param name="reprData">данные для редактирования представительства</param>
        public static void EditRepresentative(Guid manProcID, IDictionary<string, object> reprData)
        {
            // Overwrites the passport, procedure, name, document, status and address of an
            // existing representative row; party_name and the vote right are left unchanged.
            // repTable.AssemblyRepresentative[0] throws when no row has the given id.
            var addressData = (IDictionary<string, object>)reprData["адрес"];

            var repTable = AssemblyRepresentativeBO.GetByID(new Guid((string)reprData["id"]));
            var row = repTable.AssemblyRepresentative[0];

            var passportData = (IDictionary<string, object>)reprData["паспортныеДанные"];
            var serial = (string)passportData["серия"];
            var number = (string)passportData["номер"];
            var issued = (string)passportData["выдан"];
            if (!string.IsNullOrEmpty(serial) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
            {
                row.passport = string.Format("{0}, {1}, {2}", serial, number, issued);
            }
            else
            {
                row.passport = "";
            }


            row.manproc_id = manProcID;
            row.name = (string)reprData["наименованиеУчастника"];
            row.document = (string)reprData["реквизитыДокумента"];
            // The status text is matched against the descriptions on StatusRepr and stored as a
            // byte.
            row.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(StatusRepr), (string)reprData["статус"]);
            row.address = (string)addressData["полныйАдрес"];

            AssemblyRepresentativeBO.Update(repTable);
        }

        /// <summary>
        /// Получить список вопросов
        /// </summary>
        /// <returns>Массив вопросов</returns>
        public AssemblyBO.AgendaItem[] GetAgendaItems()
        {
            // Flattens the three groups in the order main, requests, additional, which differs
            // from the order of Вопросы. Main questions keep their list number, while requests are
            // always in the agenda and always use the Vote_for_Request bulletin.
            var mainQuestions = ОсновныеВопросы;
            var additionalQuestions = ДополнительныеВопросы;
            var requestQuestions = Заявки;

            var itemList = new List<AssemblyBO.AgendaItem>();

            if (mainQuestions != null)
            {
                foreach (AgendaItem agendaItem in mainQuestions)
                {
                    var item = new AssemblyBO.AgendaItem();

                    item.BulletinType = agendaItem.типБюллетеня;
                    item.Title = agendaItem.названиеВопроса;
                    item.InAgenda = agendaItem.включенВповестку;
                    item.IsWithSecuredCreditorVotes = agendaItem.учетГолосовЗалогКредиторов;
                    item.Number = agendaItem.номерВсписке;

                    itemList.Add(item);
                }

            }


            if (requestQuestions != null)
            {
                foreach (AgendaItem agendaItem in requestQuestions)
                {
                    var item = new AssemblyBO.AgendaItem();

                    item.BulletinType = DBCommon.BulletinTypes.Vote_for_Request;
                    item.Title = agendaItem.названиеВопроса;
                    item.InAgenda = true;
                    item.IsWithSecuredCreditorVotes = agendaItem.учетГолосовЗалогКредиторов;
                    item.Number = agendaItem.номерВсписке;

                    itemList.Add(item);
                }

            }

            if (additionalQuestions != null)
            {
                // Included additional questions are renumbered from 1, counting only included
                // ones, while excluded ones keep their list number. Flags true, false, true give
                // "1", "2", "2".
                var add = 1;
                foreach (AgendaItem agendaItem in additionalQuestions)
                {
                    var item = new AssemblyBO.AgendaItem();

                    item.BulletinType = agendaItem.типБюллетеня;
                    item.Title = agendaItem.названиеВопроса;
                    item.InAgenda = agendaItem.включенВповестку;
                    item.IsWithSecuredCreditorVotes = agendaItem.учетГолосовЗалогКредиторов;
                    item.Number = agendaItem.включенВповестку ? add.ToString() : agendaItem.номерВсписке;

                    itemList.Add(item);

                    if (agendaItem.включенВповестку)
                    {
                        add++;
                    }
                }

            }
            // Returns null instead of an empty array when no group had any items.
            if (itemList.Count == 0) return null;

            return itemList.ToArray();
        }


        #endregion

        #region Private methods
        private List<AgendaItem> GetQuestionList(string arrayAgendaName = "")
        {
            // A null dictionary gives null, which is the only case where the list getters return
            // null.
            if (_dictionary == null) return null;
            var voting = (IDictionary<string, object>)_dictionary["вопросы"];
            var agendaList = new List<object>();

            #region Если не указано имя нумерованного массива вопросов
            // An empty name collects main questions, then additional questions, then requests; a
            // name matching none of the three branches below yields an empty list.
            if (string.IsNullOrEmpty(arrayAgendaName))
            {
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["основныеВопросы"], AgendaItemType.MainQuestion));//Основные вопросы повестки дня
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["дополнительныеВопросы"], AgendaItemType.AdditionalQuestions));//Дополнительные вопросы
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["заявки"], AgendaItemType.RequestQuestion));// Заявки 
            }
            #endregion

            #region Если указано имя нумерованного массива вопросов
            //Основные вопросы
            if (arrayAgendaName == "основныеВопросы")
            {
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["основныеВопросы"], AgendaItemType.MainQuestion));
            }
            //Дополнительные вопросы
            if (arrayAgendaName == "дополнительныеВопросы")
            {
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["дополнительныеВопросы"], AgendaItemType.AdditionalQuestions));
            }
            //Заявки
            if (arrayAgendaName == "заявки")
            {
                agendaList.AddRange(SetQuestionSortNumber((IList<object>)voting["заявки"], AgendaItemType.RequestQuestion));
            }
            #endregion

            var agendaItems = new List<AgendaItem>();
            // Each item must be a Dictionary<string, object> holding every key read directly
            // below; a missing key throws KeyNotFoundException.
            foreach (Dictionary<string, object> agenda in agendaList)
            {
                var agendaItem = new AgendaItem();

                agendaItem.названиеВопроса = (string)agenda["названиеВопроса"];
                agendaItem.статусВопроса = (string)agenda["статусВопроса"];
                agendaItem.типРасчетаГолосов = (string)agenda["типРасчетаГолосов"];
                // TryParse of the text leaves the flag false when the value is not "true" or
                // "false".
                bool.TryParse(agenda["учетГолосовЗалогКредиторов"].ToString(), out agendaItem.учетГолосовЗалогКредиторов);
                // Bulletin names are mapped by GetBulletinType; an unknown name becomes
                // Simple_Bulletin.
                agendaItem.типБюллетеня = GetBulletinType(agenda["типБюллетеня"].ToString());
                agendaItem.формулировкаРешения = (string)agenda["формулировкаРешения"];
                agendaItem.формулировкаОтвета = (IList)agenda["формулировкаОтвета"];
                agendaItem.включенВповестку = (bool)agenda["включенВповестку"];
                agendaItem.принятоеРешение = (string)agenda["принятоеРешение"];
                if (agenda.ContainsKey("привязкаЗаявкиКдопВопросу"))
                {
                    agendaItem.привязкаЗаявкиКдопВопросу = (string)agenda["привязкаЗаявкиКдопВопросу"];
                }

                if (agenda.ContainsKey("номерВсписке"))
                {
                    agendaItem.номерВсписке = (string)agenda["номерВсписке"];
                }

                #region Для присоединения результатов голосования
                // Voting results are attached only when голосованиеПоВопросу is a dictionary. Each
                // option's fields are kept as ToString text, and an absent field is left unset.
                if (agenda.ContainsKey("голосованиеПоВопросу") && agenda["голосованиеПоВопросу"] is IDictionary<string, object>)
                {
                    agendaItem.ГолосованиеПоВопросу = (IDictionary<string, object>)agenda["голосованиеПоВопросу"];
                    if (agendaItem.ГолосованиеПоВопросу.ContainsKey("голосаПользователей"))
                    {
                        agendaItem.ГолосаПользователей = (IList<object>)agendaItem.ГолосованиеПоВопросу["голосаПользователей"];

                    }
                    if (agendaItem.ГолосованиеПоВопросу.ContainsKey("вариантыГолосования"))
                    {
                        agendaItem.ВариантыГолосования = new List<VoteResult>();


                        foreach (var item in (IList<object>)agendaItem.ГолосованиеПоВопросу["вариантыГолосования"])
                        {
                            var voteResult = new VoteResult();

                            var result = (IDictionary<string, object>)item;
                            if (result.ContainsKey("названиеВарианта"))
                            {
                                voteResult.НазваниеВарианта = result["названиеВарианта"].ToString();
                            }

                            if (result.ContainsKey("значениеОтвета"))
                            {
                                voteResult.ЗначениеОтвета = result["значениеОтвета"].ToString();
                            }

                            if (result.ContainsKey("количествоГолосов"))
                            {
                                voteResult.КоличествоГолосов = result["количествоГолосов"].ToString();
                            }

                            if (result.ContainsKey("требованияСумма"))
                            {
                                voteResult.ТребованияСумма = result["требованияСумма"].ToString();
                            }

                            agendaItem.ВариантыГолосования.Add(voteResult);
                        }
                    }
                }
                #endregion

                agendaItems.Add(agendaItem);
            }

            return agendaItems;
        }

        /// <summary>
        /// Writes 1-based number strings into the номерВсписке key of each main or additional
        /// question, in array order and overwriting earlier values; requests are returned
        /// unchanged. Because these are the dictionaries inside _dictionary, the numbers reach the
        /// json text the next time a date setter reserializes it.
        /// </summary>
        private IList<object> SetQuestionSortNumber(IList<object> questionList, AgendaItemType agendaItemType = AgendaItemType.Unknown)
        {
            switch (agendaItemType)
            {
                case AgendaItemType.MainQuestion:
                case AgendaItemType.AdditionalQuestions:
                    var NumListItem = 1;
                    foreach (Dictionary<string, object> item in questionList)
                    {
                        item["номерВсписке"] = NumListItem.ToString();
                        NumListItem++;
                    }
                    break;
                case AgendaItemType.RequestQuestion:
                    break;
                default:
                    break;
            }

            return questionList;
        }

        /// <summary>
        /// Keeps two independent counters. Participants with a vote get NumberInclude and the
        /// others get NumberNotInclude, so vote flags true, false, true give NumberInclude 1 and 2
        /// and NumberNotInclude 1. The same list is returned, modified in place.
        /// </summary>
        private List<AssemblyParticipant> NumberParticipants(List<AssemblyParticipant> assemblyParticipants)
        {
            int NumberInclude = 1;
            int NumberNotInclude = 1;
            foreach (AssemblyParticipant item in assemblyParticipants)
            {
                if (item.CanVote)
                {
                    item.NumberInclude = NumberInclude;
                    NumberInclude++;
                }
                else
                {
                    item.NumberNotInclude = NumberNotInclude;
                    NumberNotInclude++;
                }
            }
            return assemblyParticipants;
        }

        private DBCommon.BulletinTypes GetBulletinType(string type)
        {
            // Simple_Bulletin is both the default and the result for any name not listed.
            var btype = DBCommon.BulletinTypes.Simple_Bulletin;
            switch (type)
            {
                case "бюллетень1Простой":
                    btype = DBCommon.BulletinTypes.Simple_Bulletin;
                    break;
                case "бюллетень2СВариантамиРешений":
                    btype = DBCommon.BulletinTypes.Bulletin_with_solution_options;
                    break;
                case "бюллетеньПоОпределениюКоличСоставаКомитетаКредиторов":
                    btype = DBCommon.BulletinTypes.Bulletin_by_number_of_creditors_commitee;
                    break;
                case "бюллетеньОбИзбранииЧленовКомитетаКредиторов":
                    btype = DBCommon.BulletinTypes.Vote_for_Realization;
                    break;
                case "бюллетеньОСписанииДебиторскойЗадолженности":
                    btype = DBCommon.BulletinTypes.Vote_for_DebtorLoss;
                    break;
                case "бюллетень1ПростойЗастройщик":
                    btype = DBCommon.BulletinTypes.Simple_Bulletin_2;
                    break;
                case "бюллетеньПоДопВопросам":
                    btype = DBCommon.BulletinTypes.Vote_for_Request_points;
                    break;
                case "бюллетеньПоВключениюДопВопроса":
                    btype = DBCommon.BulletinTypes.Vote_for_Request;
                    break;
                case "пользовательскийБюллетень":
                    btype = DBCommon.BulletinTypes.Custom_Bulletin;
                    break;
            }
            return btype;
        }

        /// <summary>
        /// Five long status names map to short forms, four are kept as given, and anything else,
        /// null included, becomes an empty string.
        /// </summary>
        private string GetRepresentativeStatus(string status)
        {
            string dbStatus = string.Empty;
            switch (status)
            {
                case "Конкурсный кредитор":
                    dbStatus = "к.к.";
                    break;
                case "Уполномоченный орган":
                    dbStatus = "уп.ор.";
                    break;
                case "Представитель собственника имущества должника – унитарного предприятия":
                    dbStatus = "п.с.д.";
                    break;
                case "Представитель учредителей (участников) должника":
                    dbStatus = "п.уч.д.";
                    break;
                case "Представитель работников должника":
                    dbStatus = "п.р.д.";
                    break;
                case "СРО":
                case "Орган по контролю (надзору)":
                case "Участник строительства":
                case "Иной":
                    dbStatus = status;
                    break;
                default:
                    break;
            }
            return dbStatus;
        }
        private static void AddRepresentative(Guid manProcID, IDictionary<string, object> reprData, AssemblyRepresentativeDS ds)
        {
            try
            {
                // The new row belongs to ds but is not in its table until
                // AddAssemblyRepresentativeRow runs below.
                var newRep = AssemblyRepresentativeBO.NewAssemblyRepresentativeRow(ds);

                var passportData = (IDictionary<string, object>)reprData["паспортныеДанные"];
                var serial = (string)passportData["серия"];
                var number = (string)passportData["номер"];
                var issued = (string)passportData["выдан"];
                if (!string.IsNullOrEmpty(serial) && !string.IsNullOrEmpty(number) && !string.IsNullOrEmpty(issued))
                {
                    newRep.passport = string.Format("{0}, {1}, {2}", serial, number, issued);
                }
                else
                {
                    newRep.passport = "";
                }


                var addressData = (IDictionary<string, object>)reprData["адрес"];

                var repID = (string)reprData["id"];
                // An empty or null id becomes Guid.Empty, so in one dataset every entry without an
                // id collides with the first such entry.
                newRep.repr_id = !string.IsNullOrEmpty(repID) ? new Guid(repID) : Guid.Empty;
                newRep.manproc_id = manProcID;
                newRep.name = (string)reprData["наименованиеУчастника"];

                // party_name and _canvote are set only when their keys are present; otherwise they
                // keep the new row's defaults.
                if (reprData.ContainsKey("ФИОПредставителя"))
                    newRep.party_name = (string)reprData["ФИОПредставителя"];

                newRep.document = (string)reprData["реквизитыДокумента"];
                newRep.status = (byte)CodeAndDescriptionAttribute.GetValueByDescription(typeof(StatusRepr), (string)reprData["статус"]);
                newRep.address = (string)addressData["полныйАдрес"];

                if (reprData.ContainsKey("правоГолоса"))
                    newRep._canvote = (Boolean)reprData["правоГолоса"];

                var row = default(DataRow);
                var rowIndex = 0;

                // Rows.Find looks up the table's primary key; when nothing matches it returns
                // null, IndexOf(null) gives -1, and the row is added. A second entry with an id
                // already in the table is dropped.
                row = ds.AssemblyRepresentative.Rows.Find(newRep.repr_id);
                rowIndex = ds.AssemblyRepresentative.Rows.IndexOf(row);

                if (rowIndex == -1)
                {
                    ds.AssemblyRepresentative.AddAssemblyRepresentativeRow(newRep);
                }

            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при добавлении представителя", ex);
            }
        }

        private void ParseJSON(string json)
        {
            // The cast requires the JSON root to be an object, and it replaces the dictionary
            // every getter and setter works on.
            _dictionary = (Dictionary<string, object>)_ser.DeserializeObject(json);
        }
        #endregion

        public bool ЕстьВопросыДляЗалоговыхКредиторов()
        {
            // The null check covers only a null value; an absent вопросы key throws from the
            // indexer, outside the try block.
            if (_dictionary == null || _dictionary["вопросы"] == null) return false;

            var questions = (IDictionary<string, object>)_dictionary["вопросы"];
            var mainCount = 0;
            var addCount = 0;
            try
            {
                // Counts main and additional questions whose учетГолосовЗалогКредиторов is true;
                // requests are not counted. The bool cast requires a real JSON boolean, unlike the
                // TryParse in GetQuestionList.
                mainCount = ((IList<object>)questions["основныеВопросы"]).Cast<Dictionary<string, object>>().Count(вопрос => (bool)вопрос["учетГолосовЗалогКредиторов"]);
                addCount = ((IList<object>)questions["дополнительныеВопросы"]).Cast<Dictionary<string, object>>().Count(
                    вопрос => (bool)вопрос["учетГолосовЗалогКредиторов"]);
            }
            catch (Exception ex)
            {
                // The error is logged and not rethrown; a count already assigned before the
                // failure still counts, so a failure in the additional questions keeps the main
                // count.
                _log.Error(
                    "Ошибка при определении количества вопросов для залоговых кредиторов", ex);
            }

            return mainCount + addCount > 0;
        }
    }
}
