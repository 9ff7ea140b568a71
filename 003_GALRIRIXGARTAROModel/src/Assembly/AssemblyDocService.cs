/*
 * Builds printable fragments for creditor assembly documents: HTML table rows and paragraphs, a
 * sequence of XML parameter elements describing participants, an XML bulletin agenda and plain
 * text lists. Every public method builds an AssemblyAdapter, from an assembly id or a row, and
 * reads its question lists (ОсновныеВопросы, ДополнительныеВопросы, Заявки, Вопросы) or its
 * participants, and most of them append markup to a StringBuilder that is returned as a string.
 * The two count methods start from a procedure instead: they look up ManagerProcedureBO rows and
 * pick the assembly whose date equals the procedure's assembly_date. The class holds no fields, so
 * counters and running totals are passed by ref into private helpers that number rows and
 * accumulate sums for their caller. Amounts are printed through FormatCurrencyResult and shares
 * through FormatPercentPattern or a fixed P3 pattern, and free text is either wrapped in CDATA or
 * escaped before it goes into XML.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Model.Assembly.Interfaces;
using System.Globalization;
using GALRIRIX.GARTARO.Common;
using System.Data;

namespace GALRIRIX.GARTARO.Model.Assembly
{
    /// <summary>
    /// Stateless implementation of IAssemblyDocService: every call loads fresh data through the BO
    /// classes and AssemblyAdapter, so instances can be reused between calls without carrying
    /// anything over.
    /// </summary>
    public class AssemblyDocService : IAssemblyDocService
    {
        /// <summary>
        /// Counts the voting representatives of the assembly held on the procedure's assembly date
        /// and returns that number as text, or "0" when no assembly matches. The procedure is found
        /// by manager, procedure and debtor ids, and only its first row is used for both the
        /// manproc_id lookup and the date comparison.
        /// </summary>
        public string GetAssemblyRepresentativeCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId)
        {
            ManagerProcedureDS mpDS = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);

            AssemblyDS assemblyDS = AssemblyBO.GetAssembliesByManProcID(mpDS.ManagerProcedure[0].manproc_id);
            // Guid.Empty serves as the "nothing found" marker; the check after the loop relies on
            // it to decide whether an AssemblyAdapter is built at all.
            Guid lastAssemblyId = Guid.Empty;
            foreach (AssemblyDS.AssemblyRow row in assemblyDS.Assembly)
            {
                // Only the date part of each assembly row is compared, while the procedure's
                // assembly_date is used as stored, so a match needs that stored value to carry no
                // time of day. When several assemblies share the date, the loop keeps overwriting,
                // so the last matching row in table order wins. A null procedure date matches
                // nothing and the result is "0".
                if (!mpDS.ManagerProcedure[0].Isassembly_dateNull() && row.assembly_date.Date == mpDS.ManagerProcedure[0].assembly_date)
                {
                    lastAssemblyId = row.assembly_id;
                }
            }

            int count = 0;
            if (!lastAssemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assembly = new AssemblyAdapter(lastAssemblyId);
                // Only entries in Участники.AssemblyRepresentative whose _canvote flag is set are
                // counted; representatives without a vote are left out of the figure.
                count = assembly.Участники.AssemblyRepresentative.Count(assemblyParticipant => assemblyParticipant._canvote);
            }

            return count.ToString();
        }

        /// <summary>
        /// Генерирует список вопросов проведённых собраний для печати документов
        /// </summary>
        /// <param name="manProcID">Идентификатор процедуры</param>
        public string GetAssemblyAgendaSummary(Guid manProcID)
        {
            // An unknown manProcID yields an empty string rather than an exception, because the
            // Any check below returns before any assembly is loaded.
            ManagerProcedureDS managerProcedure = ManagerProcedureBO.GetByManProcId(manProcID);

            if (!managerProcedure.ManagerProcedure.Any())
            {
                return String.Empty;
            }

            StringBuilder output = new StringBuilder();

            // Assemblies are loaded by the manproc_id of the found row and then sorted by
            // assembly_date, so the summary reads in date order; rows not marked done are skipped
            // entirely and add nothing to the output.
            AssemblyDS assemblyDS = AssemblyBO.GetAssembliesByManProcID(managerProcedure.ManagerProcedure[0].manproc_id);

            foreach (AssemblyDS.AssemblyRow assemblyDSRow in assemblyDS.Assembly.AsEnumerable<AssemblyDS.AssemblyRow>().OrderBy(row => row.assembly_date))
            {
                if (assemblyDSRow.done)
                {
                    // колличество строк для заполнения
                    int rowspan = 0;
                    AssemblyAdapter assembly = new AssemblyAdapter(assemblyDSRow.assembly_id);

                    // если список заполнен, то прибавляем к колличеству строк число вопросов + 1(строка с заголовком)
                    if (assembly.ОсновныеВопросы != null && assembly.ОсновныеВопросы.Count > 0)
                    {
                        // The +1 in each branch accounts for the heading cell of that block.
                        // Example: 3 main questions and 2 included out of 4 additional ones give
                        // rowspan 3 + 1 + 2 + 1 = 7, so the date cell spans both heading rows and
                        // every question row written below it.
                        rowspan = rowspan + assembly.ОсновныеВопросы.Count + 1;
                    }

                    // если совокупность вопросов существует и не пустая, высчитываем включенные в вопросы и прибавляем их к колличеству строк для объединения
                    if (assembly.ДополнительныеВопросы != null && assembly.ДополнительныеВопросы.Count(вопрос => вопрос.включенВповестку) > 0)
                    {
                        rowspan = rowspan + assembly.ДополнительныеВопросы.Count(вопрос => вопрос.включенВповестку) + 1;
                    }

                    // объединенная и выстроенная по центру ячейка для даты собрания.
                    output.Append("<td align=\"center\" valign=\"center\" rowspan=\"").Append(rowspan).Append("\">");
                    // ToShortDateString follows the current culture, so the printed date format
                    // depends on the culture of the thread producing the document.
                    output.Append(assembly.AssemblyDate.Date.ToShortDateString()).Append("</td>");
                    // если список вопросов заполнен, выводим его на печать

                    if (assembly.ОсновныеВопросы != null)
                    {
                        output.Append("<td colspan=\"2\">Основные вопросы</td>");

                        // Every main question is printed, whether or not it is in the agenda, and
                        // is numbered by its own номерВсписке; only the additional block below is
                        // filtered by включенВповестку.
                        foreach (AgendaItem вопрос in assembly.ОсновныеВопросы)
                        {
                            output.Append("<tr>");
                            // ячейка строки для номера пункта основной повестки дня
                            output.Append("<td>");
                            output.Append(вопрос.номерВсписке);
                            output.Append(". ");
                            // ячейка строки для названия темы основного вопроса
                            output.Append(вопрос.названиеВопроса);
                            output.Append("</td>");
                            // ячейка строки для также описания принятого решения
                            output.Append("<td>");
                            output.Append(вопрос.принятоеРешение);
                            output.Append("</td>");
                            output.Append("</tr>");
                        }
                    }

                    // если совокупность дополнительных вопросов существует и не пустая
                    if (assembly.ДополнительныеВопросы != null && assembly.ДополнительныеВопросы.Count(вопрос => вопрос.включенВповестку) > 0)
                    {
                        // создаем строку для заголовка совокупности дополнительных вопросов
                        output.Append("<td colspan=\"2\">Дополнительные вопросы</td>");

                        // индекс отображаемого дополнительного вопроса
                        int index = 1;

                        // для всех дополнительных вопросов, включенных в повестку дня
                        foreach (AgendaItem вопрос in assembly.ДополнительныеВопросы.Where(вопрос => вопрос.включенВповестку))
                        {
                            // создаем строки со столбцами "номер по порядку вопроса в совокупности" + "название вопроса" - 1-ая строка
                            // "принятое по вопросу решение" - 2-ая клетка
                            output.Append("<tr>");
                            // ячейка строки для номера дополнительного вопроса
                            output.Append("<td>");
                            // This index counts only included additional questions, so excluded
                            // ones leave no gap: if the first, second and fourth of four are
                            // included, they print as 1, 2 and 3.
                            output.Append(index);
                            output.Append(". ");
                            // ячейка строки для текста дополнительного вопроса
                            output.Append(вопрос.названиеВопроса);
                            output.Append("</td>");
                            // ячейка строки для решения по вопросу
                            output.Append("<td>");
                            output.Append(вопрос.принятоеРешение);
                            output.Append("</td>");
                            output.Append("</tr>");
                            // увеличиваем счетчик на один
                            index++;
                        }
                    }
                }
            }

            return output.ToString();
        }

        /// <summary>
        /// Uses the same assembly selection as GetAssemblyRepresentativeCount, including the date
        /// rule and the last-match-wins loop, but counts AssemblyParticipantList entries whose
        /// Registred flag is set and returns the count as text.
        /// </summary>
        public string GetAssemblyParticipantListCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId)
        {
            ManagerProcedureDS mpDS = ManagerProcedureBO.GetById(managerId, procedureID, debtorId);

            AssemblyDS assemblyDS = AssemblyBO.GetAssembliesByManProcID(mpDS.ManagerProcedure[0].manproc_id);
            Guid lastAssemblyId = Guid.Empty;
            foreach (AssemblyDS.AssemblyRow row in assemblyDS.Assembly)
            {
                // A match again requires the stored procedure date to have no time of day, since
                // only the assembly side is truncated with .Date.
                if (!mpDS.ManagerProcedure[0].Isassembly_dateNull() && row.assembly_date.Date == mpDS.ManagerProcedure[0].assembly_date)
                {
                    lastAssemblyId = row.assembly_id;
                }
            }

            int count = 0;
            if (!lastAssemblyId.Equals(Guid.Empty))
            {
                AssemblyAdapter assembly = new AssemblyAdapter(lastAssemblyId);
                count = assembly.AssemblyParticipantList.Count(assemblyParticipant => assemblyParticipant.Registred);
            }

            return count.ToString();
        }

        /// <summary>
        /// Writes one representative block per listed participant, plus address, date and summary
        /// parameters, as a run of XML elements with CDATA values rather than one rooted document.
        /// Voters are numbered by voteIndex through AddVote and the rest by index through
        /// AddConcoledParticipant, while three running totals gather claim amounts and shares for
        /// the summary parameters written after the loop.
        /// </summary>
        public string GenerateRepresentativeXmlDocument(Guid assemblyID, bool forAssembly)
        {
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyID);
            List<AssemblyParticipant> assemblyParticipantList = assembly.AssemblyParticipantList;
            // hasPawn selects the whole accounting mode for the loop: when true, secured claims
            // take part in the vote and shares are measured against
            // AssemblyPresentParticipantClaimSum; when false, only unsecured claims vote and
            // shares are measured against AssemblyPresentParticipantUnsecuredClaimSum.
            bool hasPawn = assembly.ЕстьВопросыДляЗалоговыхКредиторов();

            StringBuilder output = new StringBuilder();
            XmlDocument xmldom = new XmlDocument();

            // The leading XML comment records which assembly date the data came from; it is
            // written as plain text, so the date uses the current culture's short format.
            output.AppendLine("<!-- Используются данные собрания от " + assembly.AssemblyDate.ToShortDateString() + " -->");
            // Address and date are emitted together and only when the full address is non-empty,
            // so an assembly without an address gets neither parameter.
            if (!String.IsNullOrEmpty(assembly.АдресСобрания.полныйАдрес))
            {
                // добавляем адрес собрания и дату собрания в документ
                AddParam(output, xmldom, "address", assembly.АдресСобрания.полныйАдрес);
                AddParam(output, xmldom, "date", assembly.AssemblyDate.ToString("«d» MMMM yyyy г."));
            }

            // "регистрационная" нумерация для распределения текущего участвующего(может голосовать) участника собрания
            int voteIndex = 1;
            // нумерация для участников, не включенных в голосование
            int index = 1;

            // creditorSum collects the claim amounts of included voters, creditorSumPercent their
            // VotePercent or VoteUnsecuredPercent, and presentCreditorSumPercent each claim
            // divided by the present-participant total; the last two are fractions that the P3
            // format multiplies by 100 at the end.
            decimal creditorSum = 0;
            decimal creditorSumPercent = 0;
            decimal presentCreditorSumPercent = 0;

            foreach (AssemblyParticipant assemblyParticipant in assemblyParticipantList)
            {
                // Non-voters go straight to the not-included list. A voter falls into exactly one
                // of three cases by which of ClaimSum and ClaimPawnSum is positive, so a voter
                // whose two sums are both zero produces no block at all.
                if (assemblyParticipant.CanVote)
                {
                    // если есть хоть какое-то кол-во Залоговых Кредиторов, выполняем это мегаусловие :)
                    if (hasPawn)
                    {
                        // Unsecured-only creditor in secured mode: claim and unsecured amounts are
                        // both ClaimSum and the secured amount is 0. Every division in this branch
                        // needs AssemblyPresentParticipantClaimSum to be nonzero, since decimal
                        // division by zero throws DivideByZeroException.
                        if(assemblyParticipant.ClaimSum > 0 && assemblyParticipant.ClaimPawnSum == 0)
                        {
                            AddVote(ref output, ref voteIndex, xmldom, assemblyParticipant, assemblyParticipant.ClaimSum, 0, assemblyParticipant.ClaimSum, assemblyParticipant.VotePercent, assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantClaimSum, assemblyParticipant.PresentVoteUnsecuredPercent);
                            creditorSum += assemblyParticipant.ClaimSum;
                            presentCreditorSumPercent += assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantClaimSum;
                            creditorSumPercent += assemblyParticipant.VotePercent;
                        }

                        if (assemblyParticipant.ClaimSum > 0 && assemblyParticipant.ClaimPawnSum > 0)
                        {
                            // Creditor with both kinds of claim. Example: ClaimSum 300 and
                            // ClaimPawnSum 200 against a present total of 1000 give claim_sum 500,
                            // secured 200, unsecured 300 and a present share of 500 / 1000 = 0.5,
                            // printed as 50.000 %; creditorSum grows by 500.
                            AddVote(ref output, ref voteIndex, xmldom, assemblyParticipant, assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum, assemblyParticipant.ClaimPawnSum, assemblyParticipant.ClaimSum, assemblyParticipant.VotePercent, (assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum) / assembly.AssemblyPresentParticipantClaimSum, assemblyParticipant.PresentVoteUnsecuredPercent);
                            creditorSum += assemblyParticipant.ClaimSum;
                            creditorSum += assemblyParticipant.ClaimPawnSum;
                            // считаем в совокупности вопросов(в таблице), клеймы. Для залоговых - так же(!) как и для обычных (2013-05-22).
                            presentCreditorSumPercent += (assemblyParticipant.ClaimSum + assemblyParticipant.ClaimPawnSum) / assembly.AssemblyPresentParticipantClaimSum; 
                            creditorSumPercent += assemblyParticipant.VotePercent;
                        }

                        if (assemblyParticipant.ClaimSum == 0 && assemblyParticipant.ClaimPawnSum > 0)
                        {
                            // Secured-only creditor: the claim is the pledge sum alone, the
                            // unsecured amount is 0, and both the claim and the present share add
                            // to the totals exactly as for the other voters.
                            AddVote(ref output, ref voteIndex, xmldom, assemblyParticipant, assemblyParticipant.ClaimPawnSum, assemblyParticipant.ClaimPawnSum, 0, assemblyParticipant.VotePercent, assemblyParticipant.ClaimPawnSum / assembly.AssemblyPresentParticipantClaimSum, assemblyParticipant.VotePercent);
                            creditorSum += assemblyParticipant.ClaimPawnSum;
                            // считаем в совокупности вопросов(в таблице), клеймы. Для залоговых - так же(!) как и для обычных (2013-05-22).
                            presentCreditorSumPercent += assemblyParticipant.ClaimPawnSum / assembly.AssemblyPresentParticipantClaimSum;
                            creditorSumPercent += assemblyParticipant.VotePercent;
                        }
                    }
                    else
                    {
                        if (assemblyParticipant.ClaimSum > 0 && assemblyParticipant.ClaimPawnSum == 0)
                        {
                            // In unsecured mode only ClaimSum votes. Example: ClaimSum 300 against
                            // a present unsecured total of 600 gives a present share of 0.5; here
                            // the divisor must be nonzero.
                            AddVote(ref output, ref voteIndex, xmldom, assemblyParticipant, assemblyParticipant.ClaimSum, 0, assemblyParticipant.ClaimSum, assemblyParticipant.VoteUnsecuredPercent, assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum, assemblyParticipant.PresentVoteUnsecuredPercent);
                            creditorSum += assemblyParticipant.ClaimSum;
                            presentCreditorSumPercent += assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum;
                            creditorSumPercent += assemblyParticipant.VoteUnsecuredPercent;
                        }

                        // A pledge-only creditor has no unsecured claim to vote with in this mode,
                        // so it is listed as not included and adds nothing to the totals.
                        if (assemblyParticipant.ClaimSum == 0 && assemblyParticipant.ClaimPawnSum > 0)
                        {
                            AddConcoledParticipant(ref output, ref index, xmldom, assemblyParticipant);
                        }

                        if (assemblyParticipant.ClaimSum > 0 && assemblyParticipant.ClaimPawnSum > 0)
                        {
                            // A creditor with both kinds of claim appears twice in this mode:
                            // first as a voter with its unsecured ClaimSum, then as a not-included
                            // entry, which prints the pledge sum. It therefore uses one number
                            // from each counter.
                            AddVote(ref output, ref voteIndex, xmldom, assemblyParticipant, assemblyParticipant.ClaimSum, assemblyParticipant.ClaimPawnSum, assemblyParticipant.ClaimSum, assemblyParticipant.VoteUnsecuredPercent, assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum, assemblyParticipant.PresentVoteUnsecuredPercent);
                            creditorSum += assemblyParticipant.ClaimSum;
                            presentCreditorSumPercent += assemblyParticipant.ClaimSum / assembly.AssemblyPresentParticipantUnsecuredClaimSum;
                            creditorSumPercent += assemblyParticipant.VoteUnsecuredPercent;
                            AddConcoledParticipant(ref output, ref index, xmldom, assemblyParticipant);
                        }
                    }
                }
                else
                {
                    AddConcoledParticipant(ref output, ref index, xmldom, assemblyParticipant);
                }
            }
            
            // totalcreditorsum is the assembly-wide AssemblyParticipantClaimSum, while creditorsum
            // is only what the loop added for included voters. The two share totals use invariant
            // P3, so 0.12345 prints as "12.345 %" with a dot as decimal separator.
            AddParam(output, xmldom, "totalcreditorsum", Util.FormatCurrency(assembly.AssemblyParticipantClaimSum));
            AddParam(output, xmldom, "creditorsum", Util.FormatCurrency(creditorSum));
            AddParam(output, xmldom, "creditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", creditorSumPercent));
            AddParam(output, xmldom, "presentcreditorsumpercent", string.Format(CultureInfo.InvariantCulture, "{0:P3}", presentCreditorSumPercent));
            return output.ToString();
        }

        /// <summary>
        /// Appends the block of one included voter. The caller decides which sums and shares are
        /// passed, so this method only formats them. The ref index is printed as number_included
        /// and advanced by one after the block, while number_notincluded is always "0".
        /// </summary>
        private void AddVote(ref StringBuilder output, ref int index, XmlDocument xmldom, AssemblyParticipant assemblyParticipant, decimal claimSum, decimal securedClaimSum, decimal unsecuredClaimSum, decimal votePercent, decimal votePresentPercent, decimal voteUnsecuredPresentVotePercent)
        {
            output.AppendLine("<representative>");

            AddParam(output, xmldom, "name", assemblyParticipant.RepresentativeName);
            AddParam(output, xmldom, "doc", assemblyParticipant.Document);
            AddParam(output, xmldom, "status", assemblyParticipant.Status);
            AddParam(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());
            
            string creditorData = "";
            // creditor_data joins address and passport data as "address, passport" when both are
            // non-empty, otherwise uses whichever one is non-empty; when both are empty the second
            // branch assigns the empty address.
            if (assemblyParticipant.PassportData != "" && assemblyParticipant.Address != "")
            {
                creditorData = string.Format("{0}, {1}", assemblyParticipant.Address, assemblyParticipant.PassportData);
            }
            else if (assemblyParticipant.PassportData == "")
            {
                creditorData = assemblyParticipant.Address;
            }
            else if (assemblyParticipant.Address == "")
            {
                creditorData = assemblyParticipant.PassportData;
            }
            AddParam(output, xmldom, "creditor_data", creditorData);

            AddParam(output, xmldom, "creditor", assemblyParticipant.Name);
            AddParam(output, xmldom, "number_included", index.ToString());
            AddParam(output, xmldom, "number_notincluded", "0");
            AddParam(output, xmldom, "claim_sum", Util.FormatCurrency(claimSum));
            AddParam(output, xmldom, "secured_claim_sum", Util.FormatCurrency(securedClaimSum));
            AddParam(output, xmldom, "unsecured_claim_sum", Util.FormatCurrency(unsecuredClaimSum));
            // Each share gets its own precision from FormatPercentPattern, so a small nonzero
            // share is shown with enough decimals instead of rounding to zero. The values are
            // fractions, and the P format multiplies them by 100.
            AddParam(output, xmldom, "vote_percent", string.Format(CultureInfo.InvariantCulture, FormatPercentPattern(votePercent), votePercent));
            AddParam(output, xmldom, "present_vote_percent",  string.Format(CultureInfo.InvariantCulture, FormatPercentPattern(votePresentPercent), votePresentPercent));
            AddParam(output, xmldom, "unsecured_present_vote_percent", string.Format(CultureInfo.InvariantCulture, FormatPercentPattern(voteUnsecuredPresentVotePercent), voteUnsecuredPresentVotePercent));
            // unsecured_vote_percent always comes from the participant's own VoteUnsecuredPercent,
            // not from the share arguments the caller chose.
            AddParam(output, xmldom, "unsecured_vote_percent", string.Format(CultureInfo.InvariantCulture, FormatPercentPattern(assemblyParticipant.VoteUnsecuredPercent), assemblyParticipant.VoteUnsecuredPercent));

            // The empty include element is written only by AddVote, so its presence tells an
            // included voter's block apart from one written by AddConcoledParticipant.
            output.AppendLine("<include />");
            output.AppendLine("</representative>");

            index++;
        }

        /// <summary>
        /// Appends the block of a listed participant who is not counted in the vote:
        /// number_included is "0", and number_notincluded takes the caller's ref counter, which is
        /// incremented afterwards. The claim shown is ClaimPawnSum, printed as a dash when zero;
        /// vote_percent is always a dash, and no secured or unsecured amounts or include element
        /// are written.
        /// </summary>
        private void AddConcoledParticipant(ref StringBuilder output, ref int index, XmlDocument xmldom, AssemblyParticipant assemblyParticipant)
        {
            output.AppendLine("<representative>");

            AddParam(output, xmldom, "name", assemblyParticipant.RepresentativeName);
            AddParam(output, xmldom, "doc", assemblyParticipant.Document);
            AddParam(output, xmldom, "status", assemblyParticipant.Status);
            AddParam(output, xmldom, "contact_id", assemblyParticipant.ID.ToString());

            string creditorData = "";
            // Same creditor_data rule as in AddVote: both parts joined with a comma, otherwise
            // whichever is non-empty.
            if (assemblyParticipant.PassportData != "" && assemblyParticipant.Address != "")
            {
                creditorData = string.Format("{0}, {1}", assemblyParticipant.Address, assemblyParticipant.PassportData);
            }
            else if (assemblyParticipant.PassportData == "")
            {
                creditorData = assemblyParticipant.Address;
            }
            else if (assemblyParticipant.Address == "")
            {
                creditorData = assemblyParticipant.PassportData;
            }
            AddParam(output, xmldom, "creditor_data", creditorData);

            AddParam(output, xmldom, "creditor", assemblyParticipant.Name);
            AddParam(output, xmldom, "number_included", "0");
            AddParam(output, xmldom, "number_notincluded", index.ToString());
            decimal claimSum = assemblyParticipant.ClaimPawnSum;
            AddParam(output, xmldom, "claim_sum", claimSum == 0 ? "—" : Util.FormatCurrency(claimSum));
            AddParam(output, xmldom, "vote_percent", "—");

            output.AppendLine("</representative>");

            index++;
        }

        /// <summary>
        /// Returns HTML rows for a three-column table of question, votes and decision, or an empty
        /// string for Guid.Empty. A null ОсновныеВопросы skips the main block and its heading.
        /// </summary>
        public string GetQuestionList(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty)
                return string.Empty;

            StringBuilder sb = new StringBuilder();

            AssemblyAdapter assemblyAdapter = new AssemblyAdapter(assemblyID);

            if (assemblyAdapter.ОсновныеВопросы != null)
            {
                sb.Append(
                    "<td colspan=\"3\" align=\"center\">Основные вопросы</td>");

                // All main questions are printed here, included or not, numbered by their own
                // номерВсписке; the middle cell holds only a non-breaking space so the row keeps
                // its height when printed empty.
                foreach (var вопрос in assemblyAdapter.ОсновныеВопросы)
                {
                    sb.Append("<tr>");
                    sb.Append("<td>");
                    sb.Append(вопрос.номерВсписке);
                    sb.Append(". ");
                    sb.Append(вопрос.названиеВопроса);
                    sb.Append("</td>");
                    // колонка для голосов "за/против"
                    sb.Append("<td>&#xA0;</td>");
                    // колонка для принятого решения
                    sb.Append("<td>");
                    sb.Append(вопрос.принятоеРешение);
                    sb.Append("</td>");
                    sb.Append("</tr>");
                }
            }

            // The additional block, heading included, appears only when at least one additional
            // question is in the agenda, and its numbering counts only those questions, starting
            // from 1.
            if (assemblyAdapter.ДополнительныеВопросы != null && assemblyAdapter.ДополнительныеВопросы.Count(вопрос => вопрос.включенВповестку) > 0)
            {
                sb.Append("<td colspan=\"3\" align=\"center\">Дополнительные вопросы</td>");
                int counter = 1;
                foreach (var вопрос in assemblyAdapter.ДополнительныеВопросы.Where(вопрос => вопрос.включенВповестку))
                {
                    sb.Append("<tr>");
                    sb.Append("<td>");
                    sb.Append(counter);
                    sb.Append(". ");
                    sb.Append(вопрос.названиеВопроса);
                    sb.Append("</td>");
                    // колонка для голосов "за/против"
                    sb.Append("<td>&#xA0;</td>");
                    // колонка для принятого решения
                    sb.Append("<td>");
                    sb.Append(вопрос.принятоеРешение);
                    sb.Append("</td>");
                    sb.Append("</tr>");
                    counter++;
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Writes the protocol section for each main question in the agenda: speaker line, wording
        /// put to the vote, ballot explanation, voting results chosen by bulletin type, the invalid
        /// ballot paragraph and the decision. The speaker comes from GetCreditorName, which returns
        /// the procedure's manager name, or an empty string when the procedure is unknown.
        /// </summary>
        public string GetAgendaPoints(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty)
                return String.Empty;

            StringBuilder htmlOutput = new StringBuilder();
            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            int index = 0;
            string creditorName = GetCreditorName(manProcID);

            foreach (AgendaItem вопрос in adapter.ОсновныеВопросы)
            {
                if (!вопрос.включенВповестку)
                {
                    continue;
                }

                index ++;
                htmlOutput.Append("<p>")
                          .Append(String.Format("По вопросу №{0} повестки дня выступил {1}.", вопрос.номерВсписке, creditorName))
                          .Append("</p>");

                // The wording falls back to the question title when формулировкаРешения is null or
                // empty.
                htmlOutput.Append("<p>")
                          .Append("Формулировка решения, поставленного на голосование: «")
                          .Append(String.IsNullOrEmpty(вопрос.формулировкаРешения) ? вопрос.названиеВопроса : вопрос.формулировкаРешения)
                          .Append("»")
                          .Append("</p>");

                htmlOutput.Append("<p>" + creditorName + " разъяснил порядок заполнения бюллетеней.</p>");

                // The paragraph opened here stays open through the voting results and the invalid
                // ballot text, and is closed after the decision.
                htmlOutput.Append("<p>")
                          .Append("<b>Голосовали:</b> <br/>");

                // Only the four listed bulletin types write a results block; any other value falls
                // through the switch, and the section goes straight to the invalid ballot
                // paragraph.
                switch(вопрос.типБюллетеня)
                {
                    case DBCommon.BulletinTypes.Default:
                        AddVotingResultsDefault(вопрос, ref htmlOutput);
                        break;
                    case DBCommon.BulletinTypes.New:
                        AddVotingResultsNew(вопрос, ref htmlOutput);
                        break;
                    case DBCommon.BulletinTypes.Committee:
                        AddVotingResultsCommittee(вопрос, ref htmlOutput);
                        break;
                    case DBCommon.BulletinTypes.Administrator:
                        AddApplicantResults(вопрос, ref htmlOutput);
                        break;
                }

                // AddDiscarded gets the question's own bulletin type so it reads the matching vote
                // store: a flag dictionary for Administrator ballots, the user vote list for the
                // others.
                AddDiscarded(htmlOutput, вопрос, adapter, вопрос.типБюллетеня);

                htmlOutput.Append("<b>Решили:</b> ")
                          .Append(вопрос.принятоеРешение)
                          .Append("  </p>");
            }

            return htmlOutput.ToString();
        }

        /// <summary>
        /// Проверяет, есть ли среди вопросов собрания продление процедуры реализации имущества
        /// </summary>
        /// <param name="assemblyRow">Проверяемая строка</param>
        public bool GetAssemblyForContinueRI(AssemblyDS.AssemblyRow assemblyRow)
        {
            AssemblyAdapter assembly = new AssemblyAdapter(assemblyRow);

            // An exact, case-sensitive comparison of названиеВопроса against a fixed title over
            // every item in Вопросы, so a reworded or differently spaced title returns false.
            if (assembly.Вопросы.Any(x => x.названиеВопроса == "Продление процедуры реализации имущества"))
            {
                return true;
            }

            return false;
        }

        #region GetAgendaPoints Support

        /// <summary>
        /// Prints one line per variant whose ЗначениеОтвета is exactly "yes", "no" or "absent", in
        /// stored order; any other value prints nothing. ТребованияСумма is parsed with the
        /// invariant culture, so it must use a dot as decimal separator or Decimal.Parse throws
        /// FormatException. КоличествоГолосов is printed as stored, followed by the percent sign.
        /// </summary>
        private void AddVotingResultsDefault(AgendaItem agendaItem, ref StringBuilder htmlOutput)
        {
            if (agendaItem.ВариантыГолосования != null)
            {
                foreach (VoteResult agendaItemVoteResult in agendaItem.ВариантыГолосования)
                {
                    if (agendaItemVoteResult.ЗначениеОтвета == "yes")
                    {
                        htmlOutput.Append(String.Format("«ЗА»&#xA0;— {0} ({1} %).<br/>", FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(agendaItemVoteResult.ТребованияСумма, CultureInfo.InvariantCulture))), agendaItemVoteResult.КоличествоГолосов));
                    }
                    if (agendaItemVoteResult.ЗначениеОтвета == "no")
                    {
                        htmlOutput.Append(String.Format("«ПРОТИВ»&#xA0;— {0} ({1} %).<br/>", FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(agendaItemVoteResult.ТребованияСумма, CultureInfo.InvariantCulture))), agendaItemVoteResult.КоличествоГолосов));
                    }
                    if (agendaItemVoteResult.ЗначениеОтвета == "absent")
                    {
                        htmlOutput.Append(String.Format("«ВОЗДЕРЖАЛИСЬ»&#xA0;— {0} ({1} %).<br/>", FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(agendaItemVoteResult.ТребованияСумма, CultureInfo.InvariantCulture))), agendaItemVoteResult.КоличествоГолосов));
                    }
                }
            }
            else
            {
                // Without variants a blank template is printed, with underscores in place of the
                // rouble, kopeck and percent figures.
                htmlOutput.Append("«ЗА»&#xA0;— ____ руб. ____ коп. (____ %).<br/>");
                htmlOutput.Append("«ПРОТИВ»&#xA0;— ____ руб. ____ коп. (____%).<br/>");
                htmlOutput.Append("«ВОЗДЕРЖАЛИСЬ»&#xA0;— ____ руб. ____ коп. (____ %).<br/>");
            }
        }

        /// <summary>
        /// Builds a three-column table of row number, variant text taken from ЗначениеОтвета, and
        /// its sum and vote figure. Rows are numbered from 1 in stored order, and the sum uses the
        /// same invariant parse and rouble and kopeck split as the default results.
        /// </summary>
        private void AddVotingResultsNew(AgendaItem agendaItem, ref StringBuilder htmlOutput)
        {
            htmlOutput.Append("<table border=\"1\" width=\"100%\" cellpadding=\"0\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            htmlOutput.Append("<tr align=\"center\">")
                .Append("<td width=\"5%\">")
                .Append("№ п/п")
                .Append("</td>")
                .Append("<td>")
                .Append("Варианты решения")
                .Append("</td>")
                .Append("<td width=\"30%\">")
                .Append("ЗА")
                .Append("</td>")
                .Append("</tr>");

            if (agendaItem.ВариантыГолосования != null)
            {
                int index = 1;
                foreach (VoteResult agendaItemVoteResult in agendaItem.ВариантыГолосования)
                {
                    htmlOutput.Append("<tr>");
                    htmlOutput.Append(String.Format("<td align=\"center\">{0}</td><td>&#xA0;{1}</td><td>&#xA0;{2} ({3} %).</td>", 
                        index.ToString(), 
                        agendaItemVoteResult.ЗначениеОтвета, 
                        FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(agendaItemVoteResult.ТребованияСумма, CultureInfo.InvariantCulture))), 
                        agendaItemVoteResult.КоличествоГолосов));
                    htmlOutput.Append("</tr>");
                    index ++;
                }
            }
            else
            {
                // Without variants the table gets five empty rows; the non-breaking space in the
                // first cell keeps each row visible when printed.
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td></tr>");
            }

            htmlOutput.Append("</table>");
        }

        /// <summary>
        /// Two-column table with one row per variant, labelled by НазваниеВарианта; the sum and
        /// vote figure are formatted as in the default results.
        /// </summary>
        private void AddVotingResultsCommittee(AgendaItem agendaItem, ref StringBuilder htmlOutput)
        {
            htmlOutput.Append("<table border=\"1\" width=\"70%\" cellpadding=\"3\" align=\"center\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            htmlOutput.Append("<tr align=\"center\">")
                .Append("<td width=\"40%\" align=\"center\">")
                .Append("<b>Количественный состав комитета кредиторов</b>")
                .Append("</td>")
                .Append("<td width=\"60%\" align=\"center\">")
                .Append("<b>ЗА</b>")
                .Append("</td>")
                .Append("</tr>");

            if (agendaItem.ВариантыГолосования != null)
            {
                foreach (VoteResult agendaItemVoteResult in agendaItem.ВариантыГолосования)
                {
                    // Variants named exactly "1" or "2" are dropped; every other НазваниеВарианта
                    // becomes a row label as it stands.
                    if (agendaItemVoteResult.НазваниеВарианта == "1" || 
                        agendaItemVoteResult.НазваниеВарианта == "2")
                    {
                        continue; // выбрасываем эти поля
                    }
                    htmlOutput.Append("<tr><td align=\"center\">")
                        .Append(agendaItemVoteResult.НазваниеВарианта)
                        .Append("</td><td>")
                        .Append(string.Format("{0} ({1} %)",
                                FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(agendaItemVoteResult.ТребованияСумма, CultureInfo.InvariantCulture))),
                                agendaItemVoteResult.КоличествоГолосов))
                        .Append("</td></tr>");
                }
            }
            else
            {
                // Without variants a blank template of nine rows labelled 3 through 11 is printed.
                htmlOutput.Append("<tr><td align=\"center\">3</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">4</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">5</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">6</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">7</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">8</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">9</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">10</td><td></td></tr>");
                htmlOutput.Append("<tr><td align=\"center\">11</td><td></td></tr>");
            }

            htmlOutput.Append("</table>");
        }

        /// <summary>
        /// Four-column table of candidates. The data under ГолосованиеПоВопросу["кандидатыШапка"]
        /// must be an IList&lt;object&gt; whose items are IDictionary&lt;string, object&gt; with
        /// the keys кандидат, кредитор and количествоГолосов, otherwise the casts throw
        /// InvalidCastException or the lookups throw KeyNotFoundException.
        /// </summary>
        private void AddApplicantResults(AgendaItem agendaItem, ref StringBuilder htmlOutput)
        {
            htmlOutput.Append("<table border=\"1\" width=\"100%\" cellpadding=\"3\" cellspacing=\"0\" style=\"border: 0.5pt solid black; border-collapse:collapse\">");
            htmlOutput.Append("<tr align=\"center\">")
                .Append("<td width=\"5%\">")
                .Append("<b>№ п/п</b>")
                .Append("</td>")
                .Append("<td width=\"30%\">")
                .Append("<b>Ф.И.О. кандидата в члены комитета кредиторов</b>")
                .Append("</td>")
                .Append("<td width=\"40%\">")
                .Append("<b>Наименование (Ф.И.О.) кредитора, представителем которого является кандидат</b>")
                .Append("</td>")
                .Append("<td width=\"25%\">")
                .Append("<b>Число голосов, отданное за кандидата</b>")
                .Append("</td>")
                .Append("</tr>");

            if (agendaItem.ГолосованиеПоВопросу != null &&
                agendaItem.ГолосованиеПоВопросу.ContainsKey("кандидатыШапка"))
            {
                object votingResultsObject = agendaItem.ГолосованиеПоВопросу["кандидатыШапка"];
                int counter = 0;
                foreach (object resultObject in ((IList<object>)votingResultsObject))
                {
                    // The counter is incremented before it is printed, so candidates are numbered
                    // from 1.
                    counter++;
                    var candidate = (IDictionary<string, object>) resultObject;
                    // количествоГолосов is parsed with the ru-RU culture, where a comma is the
                    // decimal separator, unlike the invariant parse applied to ТребованияСумма in
                    // the other result tables.
                    htmlOutput.Append("<tr>")
                              .Append("<td>").Append(counter).Append("</td>")
                              .Append("<td>").Append(candidate["кандидат"]).Append("</td>")
                              .Append("<td>").Append(candidate["кредитор"]).Append("</td>")
                              .Append("<td align=\"right\">").Append(FormatCurrencyResult(Util.FormatCurrency(Decimal.Parse(candidate["количествоГолосов"].ToString(), CultureInfo.GetCultureInfo("ru-RU"))))).Append("</td>")
                              .Append("</tr>");
                }
            }
            else
            {
                // Without candidate data four empty rows are printed.
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
                htmlOutput.Append("<tr><td>&#xA0;</td><td></td><td></td><td></td></tr>");
            }

            htmlOutput.Append("</table>");
        }

        /// <summary>
        /// Splits an already formatted amount at dots and commas into roubles and kopecks:
        /// "1234.56" gives "1234 руб. 56 коп." and "1234" gives "1234 руб. 00 коп."; with more than
        /// two parts only the first two are used.
        /// </summary>
        private string FormatCurrencyResult(string sum)
        {
            string strres = String.Empty;

            string[] digits = sum.Split('.', ',');

            if (digits.Length == 0 || sum.Length == 0)
                strres = "____ руб. ____ коп.";

            if (digits.Length == 1)
                strres = String.Format("{0} руб. 00 коп.", digits[0]);

            if (digits.Length >= 2)
                strres = String.Format("{0} руб. {1} коп.", digits[0], digits[1]);

            return strres;
        }

        /// <summary>
        /// Writes the protocol part after the main agenda: first every application in Заявки with
        /// default-style results, then, when any additional question is in the agenda, a numbered
        /// list of their titles followed by one full section per included additional question,
        /// built like GetAgendaPoints.
        /// </summary>
        public string GetAgendaPointsAdditional(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty)
                return string.Empty;

            StringBuilder htmlOutput = new StringBuilder();
            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);
            string creditorName = GetCreditorName(manProcID);

            if (adapter.Заявки.Count > 0)
            {
                foreach (AgendaItem вопрос in adapter.Заявки)
                {
                    htmlOutput.Append("<p>Вопрос, поставленный на голосование: ")
                            .Append("«" + вопрос.названиеВопроса + "»")
                        .Append("</p>");

                    htmlOutput.Append("<p>" + creditorName + " разъяснил порядок заполнения бюллетеней.</p>");

                    htmlOutput.Append("<p>")
                        .Append("<b>Голосовали:</b> <br/>");

                    // Applications always use the default results layout and the default invalid
                    // ballot lookup, whatever their own типБюллетеня is.
                    AddVotingResultsDefault(вопрос, ref htmlOutput);

                    AddDiscarded(htmlOutput, вопрос, adapter, DBCommon.BulletinTypes.Default);

                    htmlOutput.Append("<b>Решили:</b> ")
                        .Append(вопрос.принятоеРешение)
                        .Append("</p>")
                        .Append("</p>");
                }
            }

            bool isAnyAdditionalIssueIncludedInAgenda = false;
            // This first pass only finds out whether any additional question is included; it
            // writes the list heading and opening tag once and stops at the first hit, so no empty
            // list is opened when none is included.
            foreach (AgendaItem вопрос in adapter.ДополнительныеВопросы)
            {
                // вначале проверяем, существует ли вообще хоть один включенный в повестку дня дополнительный вопрос
                if (!вопрос.включенВповестку)
                {
                    continue;
                }
                htmlOutput.Append("<p>В повестку дня включены следующие дополнительные вопросы:</p>").Append("<ol>");
                isAnyAdditionalIssueIncludedInAgenda = true;
                break;
            }

            // то наполняем его списком..
            if (isAnyAdditionalIssueIncludedInAgenda)
            {
                foreach (AgendaItem вопрос in adapter.ДополнительныеВопросы)
                {
                    // пропускаем вопросы, не включенные в повестку дня
                    if (!вопрос.включенВповестку)
                    {
                        continue;
                    }
                    htmlOutput.Append("<li>" + вопрос.названиеВопроса + "</li>");
                }
                htmlOutput.Append("</ol>");

                // index counts only included questions, so the n-th included question is announced
                // as number n, the same position it has in the list above.
                int index = 1;
                foreach (var вопрос in adapter.ДополнительныеВопросы)
                {
                    if (!вопрос.включенВповестку)
                    {
                        continue;
                    }

                    htmlOutput.Append(String.Format("<p>По дополнительному вопросу №{0} выступил {1}.</p>", index, creditorName));

                    // As in GetAgendaPoints, the title stands in for an empty формулировкаРешения.
                    htmlOutput.Append("<p>")
                            .Append("Формулировка решения, поставленного на голосование: «")
                            .Append(String.IsNullOrEmpty(вопрос.формулировкаРешения) ? вопрос.названиеВопроса : вопрос.формулировкаРешения)
                            .Append("»")
                            .Append("</p>");

                    htmlOutput.Append("<p>" + creditorName + " разъяснил порядок заполнения бюллетеней.</p>");

                    htmlOutput.Append("<p>")
                            .Append("<b>Голосовали:</b> <br/>");

                    // Same dispatch as in GetAgendaPoints: bulletin types outside these four write
                    // no results block.
                    switch (вопрос.типБюллетеня)
                    {
                        case DBCommon.BulletinTypes.Default:
                            AddVotingResultsDefault(вопрос, ref htmlOutput);
                            break;
                        case DBCommon.BulletinTypes.New:
                            AddVotingResultsNew(вопрос, ref htmlOutput);
                            break;
                        case DBCommon.BulletinTypes.Committee:
                            AddVotingResultsCommittee(вопрос, ref htmlOutput);
                            break;
                        case DBCommon.BulletinTypes.Administrator:
                            AddApplicantResults(вопрос, ref htmlOutput);
                            break;
                    }

                    AddDiscarded(htmlOutput, вопрос, adapter, вопрос.типБюллетеня);

                    htmlOutput.Append("<b>Решили:</b> ")
                        .Append(вопрос.принятоеРешение)
                        .Append("</p>");

                    index++;
                }
            }

            return htmlOutput.ToString();
        }

        /// <summary>
        /// Добавляет в документ абзац, посвященный голосованию по вопросам, 
        /// в результате которого бюллетени некорректны
        /// </summary>
        /// <param name="htmlOutput">Строка, в которую добавляется абзац</param>
        /// <param name="agendaItem">Вопрос</param>
        /// <param name="assemblyAdapter">Собрание</param>
        /// <param name="bulletinType">Тип бюллетеня</param>
        private void AddDiscarded(StringBuilder htmlOutput, AgendaItem agendaItem, AssemblyAdapter assemblyAdapter, DBCommon.BulletinTypes bulletinType)
        {
            // count, discardSum and discardPercent gather all invalid ballots of the question;
            // AddDiscardedParticipant adds each participant's sum and share through the two ref
            // parameters.
            int count = 0;
            decimal discardSum = 0;
            decimal discardPercent = 0;

            // For Administrator ballots the invalid ones are stored as a dictionary from
            // participant id to bool under "недействительныеБюллетени"; only entries whose value
            // is true are counted, and each value must be a boxed bool for the cast to succeed.
            if (bulletinType == DBCommon.BulletinTypes.Administrator)
            {
                if (agendaItem.ГолосованиеПоВопросу != null)
                {
                    var votingResults = (Dictionary<string, object>)(object)agendaItem.ГолосованиеПоВопросу;
                    if (votingResults.ContainsKey("недействительныеБюллетени") && votingResults["недействительныеБюллетени"] != null)
                    {
                       foreach (KeyValuePair<string, object> participant in ((Dictionary<string, object>)votingResults["недействительныеБюллетени"]).Where(at => (bool)at.Value))
                       {
                           count++;
                           AddDiscardedParticipant(assemblyAdapter, agendaItem, participant.Key, ref discardSum, ref discardPercent);
                       }
                    }
                }
            }
            else if (agendaItem.ГолосаПользователей != null)
            {
                foreach (object участник in agendaItem.ГолосаПользователей)
                {
                    // Every other type reads each entry of ГолосаПользователей as a dictionary.
                    // The keys read here must exist, because the Dictionary indexer throws
                    // KeyNotFoundException for a missing key.
                    var userVote = (Dictionary<string, object>)участник;

                    bool discarded;
                    if (bulletinType == DBCommon.BulletinTypes.Default)
                    {
                        // A Default ballot counts as invalid when its vote value reads "discard";
                        // the other types compare the flag's text with "True", which is how a
                        // boolean true prints through ToString.
                        discarded = userVote["голосПоВопросу"] != null && userVote["голосПоВопросу"].ToString() == "discard";
                    }
                    else
                    {
                        discarded = userVote["бюллетеньНеДействителен"] != null && userVote["бюллетеньНеДействителен"].ToString() == "True";
                    }

                    if (discarded)
                    {
                        count++;
                        // The "id" value must be GUID text, since AddDiscardedParticipant parses
                        // it. count grows even when no participant has that id, in which case the
                        // sum and share stay unchanged.
                        AddDiscardedParticipant(assemblyAdapter, agendaItem, userVote["id"].ToString(), ref discardSum, ref discardPercent);
                    }
                }
            }

            if (count == 0)
            {
                htmlOutput.Append("<p>Бюллетеней недействительных нет.</p>");
            }
            else
            {
                string param = "<p>";

                // The noun form follows the last digit of count: 1 and 21 take the first form, 2,
                // 3, 4 and 23 the second, and 5 to 9 or 10 the third.
                switch (count % 10)
                {
                    case 1:
                        param += "{0} бюллетень признан недействительным, в совокупности содержащий {1} ({2}) голосов.";
                        break;
                    case 2:
                    case 3:
                    case 4:
                        param += "{0} бюллетеня признаны недействительными, в совокупности содержащие {1} ({2}) голосов.";
                        break;
                    default:
                        param += "{0} бюллетеней признаны недействительными, в совокупности содержащие {1} ({2}) голосов.";
                        break;
                }

                // The sum goes through the rouble and kopeck split and the share through invariant
                // P3. Example: two invalid ballots with shares 0.1 and 0.025 add up to 0.125,
                // printed as "12.500 %".
                htmlOutput.AppendFormat(param,
                                        count, FormatCurrencyResult(Util.FormatCurrency(discardSum)),
                                        string.Format(CultureInfo.InvariantCulture, "{0:P3}", discardPercent));

                htmlOutput.Append("</p>");
            }

        }

        /// <summary>
        /// Получает участника собрания по ID и добавляет его требования и голоса к итогам недействительных бюллетеней
        /// </summary>
        /// <param name="assemblyAdapter">Собрание</param>
        /// <param name="agendaItem">Вопрос</param>
        /// <param name="id">Идентификатор участника</param>
        /// <param name="discardSum">Сумма требований по недействительным бюллетеням</param>
        /// <param name="discardPercent">Доля голосов по недействительным бюллетеням</param>
        private void AddDiscardedParticipant(AssemblyAdapter assemblyAdapter, AgendaItem agendaItem, string id, ref decimal discardSum, ref decimal discardPercent)
        {
            // The id is parsed into a Guid inside the lambda, so malformed text throws
            // FormatException as soon as there is a participant to compare it with; with an empty
            // list nothing is parsed. Only the first matching participant is used.
            AssemblyParticipant participant = assemblyAdapter.AssemblyParticipantList.FirstOrDefault(participant1 => participant1.ID == new Guid(id));

            if (participant != null)
            {
                // The secured flag decides both the sum and the share family. Example: ClaimSum
                // 300 and ClaimPawnSum 200 add 500 with the flag set and 300 without it. In each
                // branch, a типРасчетаГолосов exactly equal to the present-based label picks the
                // present share; any other value picks the share of all votes.
                if (agendaItem.учетГолосовЗалогКредиторов)
                {
                    // в бюллетене "Учет голосов залоговых кредиторов"
                    discardSum += participant.ClaimSum + participant.ClaimPawnSum;
                    if (agendaItem.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        discardPercent += participant.PresentVotePercent;
                    }
                    else
                    {
                        discardPercent += participant.VotePercent;
                    }
                }
                else
                {
                    // в обычном бюллетене голосования
                    discardSum += participant.ClaimSum;
                    if (agendaItem.типРасчетаГолосов == "От числа присутствующих на собрании")
                    {
                        discardPercent += participant.PresentVoteUnsecuredPercent;
                    }
                    else
                    {
                        discardPercent += participant.VoteUnsecuredPercent;
                    }
                }
            }
        }

        #endregion

        

        /// <summary>
        /// Shorter protocol: for every question in Вопросы that is in the agenda, a bold heading
        /// with its номерВсписке and title, then a paragraph with the manager's name and the
        /// decision; no vote results or invalid ballots are written.
        /// </summary>
        public string GetAgendaPointsNew(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty)
                return String.Empty;

            StringBuilder htmlOutput = new StringBuilder();
            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            string manager = GetCreditorName(manProcID);

            foreach (AgendaItem вопрос in adapter.Вопросы)
            {
                if (!вопрос.включенВповестку)
                {
                    continue;
                }

                htmlOutput.Append("<p class=\"indent\">")
                        .Append("<b>Слушали: ")
                            .Append(вопрос.номерВсписке)
                            .Append(". ")
                            .Append(вопрос.названиеВопроса)
                        .Append("</b>")
                        .Append(".")
                        .Append("</p>")
                        .Append("<p class=\"indent\">")
                            .Append("<u>" + manager + ":</u>")
                            .Append(" По результатам голосования по ")
                            .Append(вопрос.номерВсписке)
                            .Append(" вопросу повестки собрания ")
                            .Append("<b>принято решение: ")
                            .Append(вопрос.принятоеРешение)
                            .Append("</b>")
                        .Append("</p>");
            }

            return htmlOutput.ToString();
        }

        /// <summary>
        /// Formats xml document as below:
        /// <code>
        /// <![CDATA[
        /// <Bulletin>
        ///     <ShowPercents/> either true or false
        ///     <PrintNumber/> int, optional
        ///     <Agenda>
        ///         <Item>
        ///             <Decision>
        ///                 <![CDATA[]]>
        ///             </Decision>
        ///             <DecisionToVote>
        ///                 <![CDATA[]]>
        ///             </DecisionToVote>
        ///             <InAgenda>
        ///                 either true or false
        ///             </InAgenda>
        ///             <BulletinType>
        ///                 value from GALRIRIX.GARTARO.Data.DBCommon.BulletinCode
        ///             </BulletinType>
        ///             <Number>
        ///                 Number to refer in Bulletin
        ///             </Number>
        ///             <Variants>
        ///                 <Variant>
        ///                     <font>
        ///                         <![CDATA[]]>
        ///                     </font>
        ///                 </Variant>
        ///             </Variants>
        ///             <IsPresentCalcPercent>
        ///                 either true or false
        ///             </IsPresentCalcPercent>
        ///             <IsSecuredCalcPercent>
        ///                 either true or false
        ///             </IsSecuredCalcPercent>
        ///         </Item>
        ///     </Agenda>
        /// </Bulletin>
        /// ]]>
        /// </code>
        /// </summary>
        /// <param name="assemblyID">Id of <see cref="AssemblyDS"/></param>
        public string GetXMLAgenda(Guid assemblyID, int printNumber = -1)
        {
            // Returns an empty string for Guid.Empty; otherwise the result is the serialized
            // Bulletin element described above, with no XML declaration in front of it.
            if (assemblyID == Guid.Empty)
                return string.Empty;

            XmlDocument myXML = new XmlDocument();
            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            XmlNode bulletin = myXML.AppendChild(myXML.CreateElement("Bulletin"));
            // ShowPercents comes from the global Settings.Instance and is written as "True" or
            // "False" by bool.ToString.
            bulletin.AppendChild(myXML.CreateElement("ShowPercents")).InnerText =
                Settings.Instance.AShowCreditorPercentsInBulletins.ToString();
            // номер заявления в бюллетне. Как правило, это доп-заявки, поэтому задается в зависимости от номера
            if (printNumber > -1)
            {
                // PrintNumber is written only for a non-negative printNumber, so the default of -1
                // leaves the element out.
                bulletin.AppendChild(myXML.CreateElement("PrintNumber")).InnerText = printNumber.ToString();
            }
            List<AgendaItem> agendaItems = adapter.ОсновныеВопросы;
            XmlNode node = bulletin.AppendChild(myXML.CreateElement("Agenda"));

            string labelPercentFromPresent = "От числа присутствующих на собрании";

            // All items go into one Agenda element in a fixed order: main questions, then
            // applications, then additional questions.
            foreach (AgendaItem item in agendaItems)
            {
                XmlNode itemNode = node.AppendChild(myXML.CreateElement("Item"));
                // A CDATA section cannot contain "]]>", so that sequence is split with a space
                // before wrapping; принятоеРешение must not be null, or Replace throws
                // NullReferenceException. DecisionToVote is set through InnerText, which the XML
                // writer escapes on output.
                itemNode.AppendChild(myXML.CreateElement("Decision")).
                         AppendChild(myXML.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));

                itemNode.AppendChild(myXML.CreateElement("DecisionToVote")).
                         InnerText = item.формулировкаРешения;

                itemNode.AppendChild(myXML.CreateElement("InAgenda")).
                         InnerText = item.включенВповестку.ToString();

                itemNode.AppendChild(myXML.CreateElement("BulletinType")).
                         InnerText = DBCommon.BulletinCode(item.типБюллетеня);

                itemNode.AppendChild(myXML.CreateElement("Number")).
                         InnerText = item.номерВсписке;

                XmlNode variantsNode = itemNode.AppendChild(myXML.CreateElement("Variants"));

                // Variants are filled only for New ballots; other types, and all applications and
                // additional questions, still get an empty Variants element.
                if (item.типБюллетеня == DBCommon.BulletinTypes.New)
                {

                    if (item.ВариантыГолосования != null)
                    {
                        foreach (VoteResult voteVariant in item.ВариантыГолосования)
                        {
                            XmlNode variant = variantsNode.AppendChild(myXML.CreateElement("Variant"));
                            // ReplaceBulletinString escapes the variant text and drops stray
                            // control characters first; line breaks then become literal "<br/>"
                            // before the text is assigned as InnerText.
                            variant.AppendChild(myXML.CreateElement("font")).
                                 InnerText = ReplaceBulletinString(voteVariant.ЗначениеОтвета).
                                    Replace(Environment.NewLine, "<br/>");
                        }
                    }
                }

                // IsPresentCalcPercent is "True" only when типРасчетаГолосов exactly equals
                // labelPercentFromPresent; any other value, null included, gives "False".
                itemNode.AppendChild(myXML.CreateElement("IsPresentCalcPercent")).
                         InnerText = (item.типРасчетаГолосов == labelPercentFromPresent).ToString() ;

                itemNode.AppendChild(myXML.CreateElement("IsSecuredCalcPercent")).
                         InnerText = item.учетГолосовЗалогКредиторов.ToString();

            }

            List<AgendaItem> applications = adapter.Заявки;

            foreach (AgendaItem item in applications)
            {
                XmlNode itemNode = node.AppendChild(myXML.CreateElement("Item"));
                itemNode.AppendChild(myXML.CreateElement("Decision")).
                         AppendChild(myXML.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));

                itemNode.AppendChild(myXML.CreateElement("DecisionToVote")).
                         InnerText = item.формулировкаРешения;

                // Applications are always marked as in the agenda and always carry the Application
                // bulletin code, whatever their own fields hold.
                itemNode.AppendChild(myXML.CreateElement("InAgenda")).
                         InnerText = "True";

                itemNode.AppendChild(myXML.CreateElement("BulletinType")).
                         InnerText =
                    DBCommon.BulletinCode(DBCommon.BulletinTypes.Application);

                itemNode.AppendChild(myXML.CreateElement("Number")).
                         InnerText = item.номерВсписке;

                XmlNode variantsNode = itemNode.AppendChild(myXML.CreateElement("Variants"));

                itemNode.AppendChild(myXML.CreateElement("IsPresentCalcPercent")).
                         InnerText = (item.типРасчетаГолосов == labelPercentFromPresent).ToString() ;

                itemNode.AppendChild(myXML.CreateElement("IsSecuredCalcPercent")).
                         InnerText = item.учетГолосовЗалогКредиторов.ToString();
            }
            List<AgendaItem> additional = adapter.ДополнительныеВопросы;
            // counter - для вывода сообщений определенного формата (напр, "1 дополнительному...")
            int counter = 1;
            foreach (AgendaItem item in additional)
            {

                XmlNode itemNode = node.AppendChild(myXML.CreateElement("Item"));
                itemNode.AppendChild(myXML.CreateElement("Decision")).
                         AppendChild(myXML.CreateCDataSection(item.принятоеРешение.Replace("]]>", "]] >")));

                itemNode.AppendChild(myXML.CreateElement("DecisionToVote")).
                         InnerText = item.формулировкаРешения;

                itemNode.AppendChild(myXML.CreateElement("InAgenda")).
                         InnerText = item.включенВповестку.ToString();

                itemNode.AppendChild(myXML.CreateElement("BulletinType")).
                         InnerText = DBCommon.BulletinCode(item.типБюллетеня);

                // Additional items are numbered "N дополнительному", and counter advances only
                // after an included item, so an excluded item shares the number of the next
                // included one: included, excluded, included are numbered 1, 2 and 2.
                itemNode.AppendChild(myXML.CreateElement("Number")).
                         InnerText = counter + " дополнительному";

                XmlNode variantsNode = itemNode.AppendChild(myXML.CreateElement("Variants"));

                itemNode.AppendChild(myXML.CreateElement("IsPresentCalcPercent")).
                         InnerText = (item.типРасчетаГолосов == labelPercentFromPresent).ToString() ;

                itemNode.AppendChild(myXML.CreateElement("IsSecuredCalcPercent")).
                         InnerText = item.учетГолосовЗалогКредиторов.ToString();

                if (item.включенВповестку)
                    ++counter;
            }
            

            return myXML.OuterXml;
        }

        /// <summary>
        /// Returns only &lt;li&gt; elements, with no enclosing list element: one per main question
        /// in the agenda, or four empty items when ОсновныеВопросы is null.
        /// </summary>
        public string GetAgendaSimple(Guid manProcID, Guid assemblyID)
        {
            if (assemblyID == Guid.Empty)
                return String.Empty;

            StringBuilder htmlOutput = new StringBuilder();
            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            if (adapter.ОсновныеВопросы != null)
            {
                foreach (AgendaItem вопрос in adapter.ОсновныеВопросы)
                {
                    if (!вопрос.включенВповестку)
                    {
                        continue;
                    }

                    htmlOutput.Append("<li>" + вопрос.названиеВопроса + "</li>");
                }
            }
            else
            {
                htmlOutput.Append("<li></li>");
                htmlOutput.Append("<li></li>");
                htmlOutput.Append("<li></li>");
                htmlOutput.Append("<li></li>");
            }

            return htmlOutput.ToString();
        }

        /// <summary>
        /// Maps every item of Вопросы to an AssemblyBO.AgendaItem with Id and IdBulletinUser set to
        /// Guid.Empty and an empty Message; Guid.Empty as input returns an empty array, not null.
        /// </summary>
        public AssemblyBO.AgendaItem[] GetAgendaArray(Guid assemblyID, bool isOnlyInAgenda = false)
        {
            List<AssemblyBO.AgendaItem> agendaList = new List<AssemblyBO.AgendaItem>();
            if (assemblyID == Guid.Empty)
                return agendaList.ToArray();

            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            foreach (AgendaItem вопрос in adapter.Вопросы)
            {
                AssemblyBO.AgendaItem agendaItem = new AssemblyBO.AgendaItem
                                                       {
                                                           Id = Guid.Empty,
                                                           Title = вопрос.названиеВопроса,
                                                           Message = String.Empty,
                                                           Result = вопрос.принятоеРешение,
                                                           InAgenda = вопрос.включенВповестку,
                                                           Number = вопрос.номерВсписке,
                                                           IdBulletinUser = Guid.Empty,
                                                           BulletinType = вопрос.типБюллетеня,
                                                           IsPresentCalcPercent = вопрос.типРасчетаГолосов == "От числа присутствующих на собрании"
                                                       };

                // With isOnlyInAgenda the result keeps only included questions; without it every
                // question is kept, in the order of Вопросы.
                if (isOnlyInAgenda && вопрос.включенВповестку)
                {
                    agendaList.Add(agendaItem);
                }
                else if (!isOnlyInAgenda)
                {
                    agendaList.Add(agendaItem);
                }
            }

            return agendaList.ToArray();
        }

        /// <summary>
        /// Plain text, one "номер. название" line per main question in the agenda, each ending with
        /// CRLF, the last one included; the result is empty when no question is included.
        /// </summary>
        public string GetAgendaList(Guid manProcID, Guid assemblyID)
        {
            //создаем переменную для формирования повестки дня
            string messsageText = string.Empty;

            if (assemblyID == Guid.Empty)
                return String.Empty;

            AssemblyAdapter adapter = new AssemblyAdapter(assemblyID);

            //добавляем вопросы в текст
            foreach (AgendaItem вопрос in adapter.ОсновныеВопросы)
            {
                if (!вопрос.включенВповестку)
                {
                    continue;
                }

                messsageText += вопрос.номерВсписке;
                messsageText += ". ";
                messsageText += вопрос.названиеВопроса;
                messsageText += "\r\n"; //перенос строки
            }

            return messsageText;
        }

        /// <summary>
        /// Returns the manager's name for the first procedure row found by manProcID, or an empty
        /// string when there is none; the agenda methods use it as the speaker's name.
        /// </summary>
        private string GetCreditorName(Guid manProcID)
        {
            string result = String.Empty;
            ManagerProcedureDS mpDS = ManagerProcedureBO.GetByManProcId(manProcID);

            if (mpDS.ManagerProcedure.Count > 0)
            {
                result = ManagerBO.GetManagerName(mpDS.ManagerProcedure[0].manager_id);
            }

            return result;
        }

        /// <summary>
        /// Writes one element whose text is a CDATA section, followed by CRLF; a null or empty
        /// value gives an empty CDATA section. xmldom only creates the CDATA node so its OuterXml
        /// can be used, and the node is never attached to the document. The parameter name is
        /// written unescaped, so it must be a valid element name.
        /// </summary>
        private void AddParam(StringBuilder output, XmlDocument xmldom, string param, string value)
        {
            string tempValue = string.Empty;
            if (!string.IsNullOrEmpty(value))
            {
                tempValue = value;
            }

            output.AppendFormat("<{0}>", param);
            // CDATA cannot contain its own end marker, so "a]]>b" is written as "a]] >b" to keep
            // the section well formed.
            output.Append(xmldom.CreateCDataSection(tempValue.Replace("]]>", "]] >")).OuterXml);
            output.AppendFormat("</{0}>\r\n", param);
        }

        /// <summary>
        /// Escapes &amp;, &lt; and &gt; as entities and drops control characters that are not
        /// whitespace, while tab, CR and LF stay. Example: "a&lt;b", a tab, "c" and a U+0001
        /// character become "a&amp;lt;b", a tab and "c". A null txt throws NullReferenceException.
        /// </summary>
        private string ReplaceBulletinString(string txt)
        {
            StringBuilder output = new StringBuilder();
            for (int i = 0; txt.Length > i; i++)
            {
                char ch = txt[i];
                if (ch.ToString() == "&")
                    output.Append("&amp;");
                else if (ch.ToString() == "<")
                    output.Append("&lt;");
                else if (ch.ToString() == ">")
                    output.Append("&gt;");
                else if (!(Char.IsControl(ch) && !char.IsWhiteSpace(ch)))
                    output.Append(ch);
            }
            return output.ToString();
        }

        /// <summary>
        /// Picks the smallest percent precision of at least three decimals at which a nonzero
        /// fraction does not display as zero, checking up to nine decimals.
        /// </summary>
        private string FormatPercentPattern(decimal percentValue)
        {
            // Zero always gets the three-decimal pattern and prints as "0.000 %".
            if (percentValue == 0) return "{0:P3}";

            int decimals = 3;
            // Trace for 0.0000004: times 100 is 0.00004, which rounds to 0 at 3 and 4 decimals but
            // not at 5, so "{0:P5}" is returned and prints "0.00004 %". A value that still rounds
            // to zero at 9 decimals falls back to "{0:P3}".
            while(Math.Round(percentValue * 100, decimals) == 0)
            {
                if (decimals == 9) return "{0:P3}";
                decimals ++;
            }

            return "{0:P" + decimals + "}";
        }
    }
}
