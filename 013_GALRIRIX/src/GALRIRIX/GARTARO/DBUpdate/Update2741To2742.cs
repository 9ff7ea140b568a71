/*
 * Converts the stored voting results of each meeting row into a new shape, then adds the
 * action-document links listed in an embedded resource. Update runs UpdateJson first and
 * InsertInAD second, and neither sets a transaction on its commands. UpdateJson walks every row,
 * loads the meeting's participants, and passes each of the three question arrays to
 * ChangeQuestions, which rebuilds the voting value of each question. For decided questions,
 * GetOptionsRegistryByVoting totals claim sums and vote percentages per option,
 * GetValueArrayByValueDictionary flattens the individual votes, and GenerateValueDictionary pairs
 * the two before UpdateRecord writes the serialized object back.
 */
using System;
using System.IO;
using System.Linq;
using System.Collections.Generic;
using System.Web.Script.Serialization;
using log4net;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Model.Assembly;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate
{
    /// <summary>
    /// Upgrade step from 2.74.1 to 2.74.2. It rewrites the voting results stored in the json column
    /// of every Assembly row that has a meeting id, then adds any missing action-document links
    /// from an embedded file.
    /// </summary>
    public class Update2741To2742
    {
        private readonly ILog log = LogManager.GetLogger(typeof(Update2741To2742));
        /// <summary>
        /// Used both to read and to write. DeserializeObject returns Dictionary&lt;string,
        /// object&gt; for JSON objects and object[] for arrays, which is why the code below casts
        /// to IDictionary and tests for object[]. Serialize turns the anonymous objects built later
        /// into JSON, using their property names as keys.
        /// </summary>
        private readonly JavaScriptSerializer serializer = new JavaScriptSerializer();

        public void Update(System.Data.IDbConnection connection)
        {
            log.InfoFormat("Start update json verson {0}", "2.74.1 -- 2.74.2");

            this.UpdateJson(connection);

            InsertInAD("ActionDocs.sql", connection);
        }

        private void UpdateJson(System.Data.IDbConnection conn)
        {
            using (System.Data.IDbCommand cmd = conn.CreateCommand())
            {
                // Every row is read, so the JSON of each meeting with an id is parsed and
                // serialized again even when it has no questions to convert.
                cmd.CommandText = string.Format("SELECT json FROM Assembly");
                using (System.Data.IDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var json = reader["json"];
                        // The cast assumes the column holds a JSON object. A top-level array or
                        // scalar throws InvalidCastException, and a JSON null yields null, which
                        // skips the row.
                        var jsonObj = (IDictionary<string, object>)serializer.DeserializeObject(json.ToString());

                        if (jsonObj != null)
                        {
                            // A missing key throws KeyNotFoundException. A non-empty value must be
                            // Guid text, or the constructor below throws FormatException. Nothing
                            // in UpdateJson catches either, so the whole scan stops.
                            if (jsonObj["idСобрания"].ToString() != "")
                            {
                                Guid creditorMeetingId = new Guid(jsonObj["idСобрания"].ToString());
                                AssemblyAdapter assemblyAdapter = new AssemblyAdapter(creditorMeetingId);
                                // These participants supply the claim sums and vote percentages
                                // that weight every vote cast at this meeting.
                                List<AssemblyParticipant> partList = assemblyAdapter.AssemblyParticipantList;

                                // All three keys must be present; if one is missing, the lookup
                                // throws before any question is converted.
                                IDictionary<string, object> questions = (IDictionary<string, object>)jsonObj["вопросы"];
                                var mainQuestions = questions["основныеВопросы"];
                                var otherQuestions = questions["дополнительныеВопросы"];
                                var claims = questions["заявки"];

                                // Passed by ref because ChangeQuestions replaces the value with a
                                // new array when it is an object[]. Any other value, null
                                // included, comes back unchanged.
                                ChangeQuestions(ref mainQuestions,partList);
                                ChangeQuestions(ref otherQuestions, partList);
                                ChangeQuestions(ref claims, partList);

                                // The question dictionaries were already edited in place; these
                                // assignments store the new arrays in the same dictionary that
                                // jsonObj holds.
                                questions["основныеВопросы"] = mainQuestions;
                                questions["дополнительныеВопросы"] = otherQuestions;
                                questions["заявки"] = claims;
                                
                                jsonObj["вопросы"] = questions;

                                // A row with an empty id has nothing converted and no id to be
                                // written back by, so only rows converted above are saved.
                                UpdateRecord(creditorMeetingId, serializer.Serialize(jsonObj), conn);
                            }                    
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rewrites the voting value of each question in an array. A question whose status matches
        /// the decided text gets option totals. For a simple ballot, the old voting value is itself
        /// the vote array; for a ballot with variants, it is a dictionary holding the user votes
        /// and the variant list. Any failure, such as a missing key, is rethrown wrapped in an
        /// Exception, with the cause kept as the inner exception.
        /// </summary>
        private void ChangeQuestions(ref object questions, List<AssemblyParticipant> participants)
        {
            try
            {
                object[] questionArray = questions as object[];
                if (questionArray != null)
                {
                    object[] items = questionArray.ToArray();
                    // The foreach casts each element to IDictionary. A non-object element throws
                    // InvalidCastException here, and a null one throws on its first key access.
                    foreach (IDictionary<string, object> question in items)
                    {
                        if (question["статусВопроса"].ToString() == "Решение принято")
                        {
                            // bool.TryParse accepts True or False in any letter case, and the
                            // serializer returns a JSON true as a bool whose ToString is True. Any
                            // other text leaves the flag false, so the unsecured sums and
                            // percentages are used.
                            bool.TryParse(question["учетГолосовЗалогКредиторов"].ToString(), out bool escrowsRegistration);
                            // Only this exact text selects percentages counted from those present;
                            // any other value counts from the total.
                            bool isCountingBasedOnPresent = question["типРасчетаГолосов"].ToString() == "От числа присутствующих на собрании";
                            object result = null;

                            object[] options = new object[0];

                            switch (question["типБюллетеня"].ToString())
                            {
                                case "бюллетень1Простой":
                                    options = GetOptionsRegistryByVoting(escrowsRegistration, isCountingBasedOnPresent, question["голосованиеПоВопросу"], participants);
                                    var votes = GetValueArrayByValueDictionary(question["голосованиеПоВопросу"]);
                                    result = GenerateValueDictionary(votes, options);
                                    break;
                                case "бюллетень2СВариантамиРешений":
                                    IDictionary<string, object> voting = (IDictionary<string, object>)question["голосованиеПоВопросу"];
                                    options = GetOptionsRegistryByVoting(escrowsRegistration, isCountingBasedOnPresent, voting["голосаПользователей"], participants, voting["вариантыГолосования"]);
                                    var userVotes = GetValueArrayByValueDictionary(voting["голосаПользователей"]);
                                    result = GenerateValueDictionary(userVotes, options);
                                    break;
                            }

                            // Result stays null only when the ballot type matches neither case.
                            // The question then keeps its old voting value.
                            if(result != null) {
                                question["голосованиеПоВопросу"] = result;
                            }
                            
                        }
                        else
                        {
                            // Undecided simple ballots still get the new shape, with their votes
                            // flattened and an empty option list. Undecided questions of any other
                            // type are left as they were.
                            if (question["типБюллетеня"].ToString() == "бюллетень1Простой")
                            {
                                object[] emptyOptionsreg = new object[0];
                                var votes = GetValueArrayByValueDictionary(question["голосованиеПоВопросу"]);
                                var result = GenerateValueDictionary(votes, emptyOptionsreg);
                                question["голосованиеПоВопросу"] = result;
                            }
                        }
                    }

                    // ToArray copied the array but not the dictionaries, so items holds the same
                    // edited question objects as the original.
                    questions = items;
                }
            }
            catch(Exception ex)
            {
                throw new Exception("Ошибка при обновлении вопросов", ex);
            }          
        }

        /// <summary>
        /// The row is chosen by the id read from the JSON. If no assembly_id equals it, the
        /// statement updates nothing and raises no error. The command is built without a
        /// transaction.
        /// </summary>
        private static void UpdateRecord(Guid assemblyId, string json, System.Data.IDbConnection conn)
        {
            System.Data.IDbCommand cmd = DBUpdateFactory.CreateDbCommand("UPDATE Assembly SET json = @json WHERE assembly_id = @assembly_id", conn);
            cmd.AddParameterWithValue("@json", json, System.Data.DbType.String);
            cmd.AddParameterWithValue("@assembly_id", assemblyId, System.Data.DbType.Guid);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Inserts links from an embedded resource found by name suffix; the first manifest name
        /// ending in fileName is used. Each line is read as Windows-1251 text, stripped of double
        /// quotes and split on semicolons. Its first three fields are parsed as Guids for
        /// procedure, action and document, so "{x}";"{y}";"{z}" becomes three ids. A line with
        /// fewer than three fields, or a field that is not a Guid, throws, and every failure is
        /// rethrown wrapped.
        /// </summary>
        private static void InsertInAD(string fileName, System.Data.IDbConnection conn)
        {
            try
            {
                string resourceName = null;
                System.IO.Stream stream = null;
                foreach (string name in typeof(Update2741To2742).Assembly.GetManifestResourceNames())
                    if (name.EndsWith(fileName))
                    {
                        resourceName = name;
                        break;
                    }
                if (resourceName != null) 
                    stream = typeof(Update2741To2742).Assembly.GetManifestResourceStream(resourceName);

                // A missing resource is reported as a program error that tells the user to contact
                // the developers.
                if (stream == null || resourceName == null)
                {                  
                    throw new Exception(string.Format("Ошибка в программе. Не найден файл {0}, обратитесь к разработчикам", fileName));
                }
                System.IO.StreamReader reader = new System.IO.StreamReader(stream, System.Text.Encoding.GetEncoding(1251));
                // Existing links are loaded once, before the loop, and not refreshed. A line that
                // appears twice in the file is therefore not seen as existing on its second
                // occurrence, and is inserted again.
                ActionDocumentDS actionDocuments = ActionDocumentBO.GetAll();
                string insertCommand = "INSERT INTO ActionDocument (procedure_id,action_id,document_id) VALUES (@procedure_id,@action_id,@document_id);";
                while (!reader.EndOfStream)
                {
                    string line = reader.ReadLine();
                    if (line != null)
                    {
                        line = line.Replace("\"", "");
                        string[] ids = line.Split(new char[] { ';' });
                        // A link counts as existing only when all three ids match a single loaded
                        // row.
                        ActionDocumentDS.ActionDocumentRow row = actionDocuments.ActionDocument.Rows.Cast<ActionDocumentDS.ActionDocumentRow>().FirstOrDefault(doc =>
                            doc.procedure_id == new Guid(ids[0])
                            && doc.action_id == new Guid(ids[1])
                            && doc.document_id == new Guid(ids[2]));
                        if (row == null)
                        {
                            System.Data.IDbCommand cmd = conn.CreateCommand();
                            cmd.CommandText = insertCommand;
                            cmd.AddWithValue("@procedure_id", new Guid(ids[0]));
                            cmd.AddWithValue("@action_id", new Guid(ids[1]));
                            cmd.AddWithValue("@document_id", new Guid(ids[2]));
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                throw new Exception("Ошибка при обновлении мероприятий", ex);
            }
        }

        /// <summary>
        /// Totals a simple ballot. Each vote adds its participant's claim sum, and its percentage
        /// times 100, to one of the four answers. pawnVotes picks ClaimPawnSum and the secured
        /// percentages instead of ClaimSum and the unsecured ones, and presentBased picks the
        /// Present percentages. Example: with pawnVotes true and presentBased false, two yes votes
        /// from participants with VotePercent 0.25 and 0.10 and ClaimPawnSum 1000 and 400 give yes
        /// a percent of 35 and a claim sum of 1400.
        /// </summary>
        private object[] GetOptionsRegistryByVoting(bool pawnVotes, bool presentBased, object votes, List<AssemblyParticipant> participants)
        {
            try
            {
                var options = new List<object>();
                var yescc = 0m;
                var yesptv = 0m;
                var noacc = 0m;
                var noptv = 0m;
                var abscc = 0m;
                var absptv = 0m;
                var discicc = 0m;
                var discitv = 0m;

                // If votes is not an array, the method returns an empty option list rather than
                // four options with zero totals.
                if (votes is object[] arrvotes)
                {
                    foreach (var vote in arrvotes.ToArray())
                    {
                        IDictionary<string, object> voteData = (IDictionary<string, object>)vote;
                        decimal claimsum = default(decimal);
                        decimal sumperc = default(decimal);
                        // A voter who is not among the participants keeps zero weight, so the vote
                        // adds nothing to its answer.
                        AssemblyParticipant participant = participants.FirstOrDefault(b => b.ID == new Guid(voteData["id"].ToString()));
                        if (participant != null)
                        {
                            claimsum = pawnVotes ? participant.ClaimPawnSum : participant.ClaimSum;
                            sumperc = pawnVotes ? (presentBased ? participant.PresentVotePercent : participant.VotePercent) : (presentBased ? participant.PresentVoteUnsecuredPercent : participant.VoteUnsecuredPercent);
                        }

                        // Answers other than these four add nothing. Unlike the overload for
                        // variant ballots, this one reads no invalid-ballot flag, so every vote in
                        // the array is totalled.
                        switch (voteData["голосПоВопросу"].ToString())
                        {
                            case "yes":
                                yescc = yescc + claimsum;
                                yesptv = yesptv + sumperc * 100;
                                break;
                            case "no":
                                noacc = noacc + claimsum;
                                noptv = noptv + sumperc * 100;
                                break;
                            case "absent":
                                abscc = abscc + claimsum;
                                absptv = absptv + sumperc * 100;
                                break;
                            case "discard":
                                discicc = discicc + claimsum;
                                discitv = discitv + sumperc * 100;
                                break;
                        }
                    }

                    // When votes is an array, all four options are added in this order even if
                    // their totals are zero. Each uses the answer word as both its name and its
                    // value.
                    options.Add(GetOptionRegistry("yes", "yes", yesptv, yescc));
                    options.Add(GetOptionRegistry("no", "no", noptv, noacc));
                    options.Add(GetOptionRegistry("absent", "absent", absptv, abscc));
                    options.Add(GetOptionRegistry("discard", "discard", discitv, discicc));
                }

                return options.ToArray();
            }
            catch(Exception ex)
            {
                throw new Exception("Ошибка при заполнении вариантов по вопросу первого типа", ex);
            }         
        }

        /// <summary>
        /// Totals a ballot with user-defined variants. yescc and yesptv hold, for every variant
        /// name, its claim sum and its percentage, each starting at zero; a name listed twice makes
        /// Add throw. Votes flagged invalid are skipped. Every other vote's answer must equal a
        /// variant name, or the indexer throws KeyNotFoundException and the error is rethrown
        /// wrapped. The result lists the variants in their given order, each named by its variant
        /// name and valued by its answer value.
        /// </summary>
        private object[] GetOptionsRegistryByVoting(bool pawnVotes, bool presentBased, object votes, List<AssemblyParticipant> participants, object votingOptions)
        {
            try
            {
                var options = new List<object>();
                Dictionary<string, decimal> yescc = new Dictionary<string, decimal>();
                Dictionary<string, decimal> yesptv = new Dictionary<string, decimal>();

                if (votingOptions is object[] arropt)
                {
                    foreach (var opt in arropt.ToArray())
                    {
                        IDictionary<string, object> optionData = (IDictionary<string, object>)opt;
                        string optionName = optionData["названиеВарианта"].ToString();
                        yescc.Add(optionName, 0);
                        yesptv.Add(optionName, 0);
                    }

                    // If the variant list is an array but votes is not, no option is added. The
                    // result is then empty, so even the variants with zero totals are dropped.
                    if (votes is object[] arrvotes)
                    {
                        foreach (var vote in arrvotes.ToArray())
                        {
                            IDictionary<string, object> voteData = (IDictionary<string, object>)vote;
                            // A missing flag key throws. Text that bool.TryParse cannot read
                            // leaves the flag false, so the ballot counts as valid.
                            bool.TryParse(voteData["бюллетеньНеДействителен"].ToString(), out bool invalid);
                            if (!invalid)
                            {
                                decimal claimsum = default(decimal);
                                decimal sumperc = default(decimal);
                                AssemblyParticipant participant = participants.FirstOrDefault(b => b.ID == new Guid(voteData["id"].ToString()));
                                if (participant != null)
                                {
                                    claimsum = pawnVotes ? participant.ClaimPawnSum : participant.ClaimSum;
                                    sumperc = pawnVotes ? (presentBased ? participant.PresentVotePercent : participant.VotePercent) : (presentBased ? participant.PresentVoteUnsecuredPercent : participant.VoteUnsecuredPercent);
                                }

                                string answer = voteData["голосПоВопросу"].ToString();

                                // Example: variants A and B, a valid vote for A from a participant
                                // with 0.2 and 500, an invalid vote for A, and a valid vote for B
                                // from a participant with 0.1 and 300. The result is A with 20 and
                                // 500, and B with 10 and 300.
                                yescc[answer] = yescc[answer] + claimsum;
                                yesptv[answer] = yesptv[answer] + sumperc * 100;
                            }
                        }

                        foreach (var opt in arropt.ToArray())
                        {
                            IDictionary<string, object> optionData = (IDictionary<string, object>)opt;
                            string optionName = optionData["названиеВарианта"].ToString();
                            options.Add(GetOptionRegistry(optionName, optionData["значениеОтвета"].ToString(), yesptv[optionName], yescc[optionName]));
                        }                      
                    }
                }

                return options.ToArray();
            }
            catch (Exception ex)
            {
                throw new Exception("Ошибка при заполнении вариантов по вопросу второго типа", ex);
            }
        }

        /// <summary>
        /// Builds the new voting value. Once serialized, it becomes an object whose u holds the
        /// flattened votes and whose g holds the option totals.
        /// </summary>
        private object GenerateValueDictionary(object votes, object[] options)
        {
            return new
            {
                u = votes,
                g = options
            };
        }

        /// <summary>
        /// Percent and claim sum are stored as text, rounded to three and two decimal places.
        /// Replacing the comma gives a dot separator under any culture: 35 prints as 35,000 under a
        /// comma culture and is saved as 35.000.
        /// </summary>
        private object GetOptionRegistry(string name, string value, decimal percent, decimal claimSum)
        {
            return new
            {
                r = name,
                n = value,
                v = percent.ToString("0.000").Replace(",", "."),
                cc = claimSum.ToString("0.00").Replace(",", ".")
            };
        }

        /// <summary>
        /// Flattens a vote array into objects. In each, u is the voter's id value passed through
        /// unchanged, e is the answer or an empty string when the answer key is missing, and se is
        /// false. A missing id key throws and is rethrown wrapped. Input that is not an array
        /// yields an empty array.
        /// </summary>
        private object[] GetValueArrayByValueDictionary(object votes)
        {
            try
            {
                var voteArray = votes as object[];

                var returnObj = new List<object>();
                if (voteArray != null)
                {
                    var values = voteArray.ToArray();

                    foreach (var value in values)
                    {
                        var v = (IDictionary<string, object>)value;
                        var vote = v.ContainsKey("голосПоВопросу") ? v["голосПоВопросу"].ToString() : "";
                        returnObj.Add(new { u = v["id"], e = vote, se = false });
                    }
                }

                return returnObj.ToArray();
            }
            catch(Exception ex)
            {
                throw new Exception("Ошибка при заполнении голосования по вопросу", ex);
            }
        }
    }
}
