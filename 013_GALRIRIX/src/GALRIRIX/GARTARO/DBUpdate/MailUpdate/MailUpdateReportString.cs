/*
 * Rebuilds the report_string text of the outgoing and incoming mail records of every procedure
 * returned by ManagerProcedureBO.GetAll, as a database upgrade step for version 3.96 or 3.99.1.
 * Update stores the target version in a field that UpdateMailDS reads to pick the outgoing text
 * builder: Get396UpdateStringMailOut puts the send date at the front, while
 * Get3991UpdateStringMailOut adds no date. Incoming records always go through
 * Get396UpdateStringMailIn, which words the text from the outgoing request the reply answers.
 * Changed rows are saved through the business-object update methods, and outgoing rows are also
 * pushed through a data adapter whose UPDATE command GetCommand builds.
 */
using System;
using System.Data;
using System.Linq;
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using GALRIRIX.GARTARO.Data.BO.Mail;
using GALRIRIX.GARTARO.Domain.Debtor;

namespace GALRIRIX.GARTARO.DBUpdate.MailUpdate
{
	public class MailUpdateReportString
	{
		private readonly ILog log = LogManager.GetLogger(typeof(MailUpdateReportString));

		/// <summary>
		/// Holds the version passed to Update. UpdateMailDS compares it with "3.96" and "3.99.1";
		/// any other value leaves the loaded outgoing text as it is.
		/// </summary>
		private string currentVersion;

		/// <summary>
		/// The connection argument is not used here. Reads and writes go through the business
		/// objects and DB.g_Connection. Only "3.96" and "3.99.1" rewrite outgoing text, but
		/// incoming text is rebuilt for any version.
		/// </summary>
		public void Update(IDbConnection connection, string version)
		{
			currentVersion = version;

			// This check only chooses the log line, which names the version being upgraded from
			// and to.
			if (currentVersion == "3.96")
			{
				log.InfoFormat("Обновляем данные для отчетов: {0} -- {1}", "3.95.1", "3.96");
			}
			else if (currentVersion == "3.99.1")
			{
				log.InfoFormat("Обновляем данные для отчетов: {0} -- {1}", "3.99.0", "3.99.1");
			}

			// обновляем исходящие
			// получаем все процедуры
			var ds = ManagerProcedureBO.GetAll();

			// Outgoing records are handled before incoming ones for each procedure. A failure in
			// UpdateMailDS is rethrown with the procedure ID and ends the whole run, so later
			// procedures are not processed.
			foreach (ManagerProcedureDS.ManagerProcedureRow procedureRow in ds.ManagerProcedure)
			{
				log.DebugFormat("Обновление для процедуры ID: {0}", procedureRow.manproc_id);


				UpdateMailDS(procedureRow);


				// The debtor details are loaded once per procedure and shared by all of its
				// incoming records.
				DebtorData.DebtorFullInfo debtorInfo = DeptorBO.GetDebtorInfo(procedureRow.deptor_id);
				UpdateMailInDS(procedureRow, debtorInfo);


				log.DebugFormat("Обновление для процедуры ID: {0} выполнено", procedureRow.manproc_id);
			}

			log.Info("Данные для отчетов обновлены");
		}

		private void UpdateMailDS(ManagerProcedureDS.ManagerProcedureRow procedureRow)
		{
			try
			{
				// получаем исходящие записи, для текущей процедуры
				MailOutDS ds = MailOutBO.GetByManProcId(procedureRow.manproc_id);

				// A procedure with no outgoing records returns here without writing anything.
				if (ds.MailOut.Count == 0)
				{
					log.DebugFormat("Нет исходящих для процедуры ID: {0}, нечего обновлять", procedureRow.manproc_id);
					return;
				}

				// проходим по каждому исходящему
				foreach (MailOutDS.MailOutRow mailRow in ds.MailOut)
				{
					// A row is assigned new text even when the builder returns an empty string, so
					// earlier text can be cleared.
					if (currentVersion == "3.96")
					{
						mailRow.report_string = Get396UpdateStringMailOut(procedureRow, mailRow);
					}
					else if (currentVersion == "3.99.1")
					{
						mailRow.report_string = Get3991UpdateStringMailOut(procedureRow, mailRow);
					}

					// include_report is only ever switched on here, never off. This includes rows
					// that kept their loaded text because the version matched neither builder.
					if (!string.IsNullOrEmpty(mailRow.report_string))
					{
						mailRow.include_report = true;
					}
				}

				// GetChanges returns null when no row is in the Modified state. In that case the
				// procedure ends here without saving.
				var changeds = (MailOutDS)ds.GetChanges(DataRowState.Modified);

				if (changeds == null || changeds.Tables[0].Rows.Count == 0)
				{
					log.DebugFormat("Для текущей процедуры c ID {0} не удалось создать хотя бы одно исходящее для отчета... ", procedureRow.manproc_id);

					return;
				}

				//Сохраняем измененные данные
				MailOutBO.Update396_3991(ds);

				IDbCommand command = GetCommand();

				var adapter = DB.g_Connection.GetAdapter();
				// Mapping the default source table "Table" to MailOut makes adapter.Update(ds)
				// write the rows of the MailOut table.
				adapter.TableMappings.Add("Table", "MailOut");
				adapter.UpdateCommand = command;
				adapter.Update(ds);


			}
			catch (Exception exp)
			{
				// The wrapper adds the procedure ID to the message and keeps the original error as
				// the inner exception.
				throw new Exception(string.Format("Произошла ошибка при обновлении исходящих для процедуры ID: {0}", procedureRow.manproc_id), exp);
			}
		}

		/// <summary>
		/// The "?" placeholders are positional, so the parameters must be added in exactly the
		/// order they appear in the text, ending with mail_id for the WHERE clause. Reordering,
		/// adding or dropping one would shift values into the wrong columns.
		/// </summary>
		private IDbCommand GetCommand()
		{
			IDbCommand dbCommand = DB.g_Connection.CreateCommand();
			dbCommand.CommandText = "UPDATE MailOut SET mail_number=?, sender=?, document_name=?, send_date=?, receipt_date=?, " +
									"sender_address=?, original_document_id=?, is_list=?, parent_id=?, author=?, is_return=?, " +
									"notes=?, type_request=?, reply_id=?, contact_id=?, contact_data=?, document_info=?, delivery_date=?, " +
									"reply_date=?, remember_date=?, mail_registry_id=?, post_track_number=?, transaction_id=?, include_report=?, report_string =? " +
									"WHERE (mail_id = ?)";

			dbCommand.AddParameterWithoutValue("mail_number", DbType.String, 50, "mail_number");
			dbCommand.AddParameterWithoutValue("sender", DbType.String, 255, "sender");
			dbCommand.AddParameterWithoutValue("document_name", DbType.String, 255, "document_name");
			dbCommand.AddParameterWithoutValue("send_date", DbType.DateTime, 0, "send_date");
			dbCommand.AddParameterWithoutValue("receipt_date", DbType.DateTime, 0, "receipt_date");
			dbCommand.AddParameterWithoutValue("sender_address", DbType.String, 255, "sender_address");
			dbCommand.AddParameterWithoutValue("original_document_id", DbType.Guid, 0, "original_document_id");
			dbCommand.AddParameterWithoutValue("is_list", DbType.Boolean, 1, "is_list");
			dbCommand.AddParameterWithoutValue("parent_id", DbType.Guid, 0, "parent_id");
			dbCommand.AddParameterWithoutValue("author", DbType.Guid, 0, "author");
			dbCommand.AddParameterWithoutValue("is_return", DbType.Boolean, 1, "is_return");
			dbCommand.AddParameterWithoutValue("notes", DbType.String, 0, "notes");
			dbCommand.AddParameterWithoutValue("type_request", DbType.Int32, 0, "type_request");
			dbCommand.AddParameterWithoutValue("reply_id", DbType.Guid, 0, "reply_id");
			dbCommand.AddParameterWithoutValue("contact_id", DbType.Guid, 0, "contact_id");
			dbCommand.AddParameterWithoutValue("contact_data", DbType.String, 0, "contact_data");
			dbCommand.AddParameterWithoutValue("document_info", DbType.String, 0, "document_info");
			dbCommand.AddParameterWithoutValue("delivery_date", DbType.DateTime, 0, "delivery_date");
			dbCommand.AddParameterWithoutValue("reply_date", DbType.DateTime, 0, "reply_date");
			dbCommand.AddParameterWithoutValue("remember_date", DbType.DateTime, 0, "remember_date");
			dbCommand.AddParameterWithoutValue("mail_registry_id", DbType.Guid, 0, "mail_registry_id");
			dbCommand.AddParameterWithoutValue("post_track_number", DbType.String, 50, "post_track_number");
			dbCommand.AddParameterWithoutValue("transaction_id", DbType.Guid, 0, "transaction_id");
			dbCommand.AddParameterWithoutValue("include_report", DbType.Boolean, 1, "include_report");
			dbCommand.AddParameterWithoutValue("report_string", DbType.String, 0, "report_string");
			dbCommand.AddParameterWithoutValue("mail_id", DbType.Guid, 0, "mail_id");
			return dbCommand;
		}

		/// <summary>
		/// Incoming records always use the 3.96 builder, whatever the version. Unlike outgoing
		/// records, they are saved only through MailInBO.Update396 and never get include_report
		/// set. Errors here are not wrapped with the procedure ID.
		/// </summary>
		private void UpdateMailInDS(ManagerProcedureDS.ManagerProcedureRow procedureRow, DebtorData.DebtorFullInfo debtorInfo)
		{
			MailDS ds = MailInBO.GetByManProcId(procedureRow.manproc_id);

			if (ds.MailIn.Count == 0)
			{
				log.DebugFormat("Нет исходящих для процедуры ID: {0}, нечего обновлять", procedureRow.manproc_id);
				return;
			}

			// проходим по каждому входящему
			foreach (MailDS.MailInRow mailRow in ds.MailIn)
			{
				// A record that answers no outgoing request gets an empty string here.
				mailRow.report_string = Get396UpdateStringMailIn(procedureRow, mailRow, debtorInfo);
			}

			var changeds = (MailDS)ds.GetChanges(DataRowState.Modified);

			if (changeds == null || changeds.Tables[0].Rows.Count == 0)
			{
				log.DebugFormat("Для текущей процедуры c ID {0} не удалось создать хотя бы одно входящее для отчета... ", procedureRow.manproc_id);
				return;
			}

			//Сохраняем измененные данные
			MailInBO.Update396(ds);



		}

		/// <summary>
		/// The text starts with the send date as a short date. The wording depends on type_request
		/// and on whether the procedure or its parent has one of the monitoring procedure types. A
		/// row with no type_request gets an empty string.
		/// </summary>
		private string Get396UpdateStringMailOut(ManagerProcedureDS.ManagerProcedureRow procedureRow, MailOutDS.MailOutRow mailRow)
		{
			Guid procedure_id = procedureRow.procedure_id;

			// A procedure without a parent compares against Guid.Empty, so only the procedure's
			// own type can match.
			Guid parent_id = procedureRow.Isp_parent_idNull() ? Guid.Empty : procedureRow.p_parent_id;

			string reportString = string.Empty;

			if (mailRow.Istype_requestNull())
				return reportString;

			// Type 13 outside a BankruptActivityMonitoring procedure does not stop here. It falls
			// through to the generic text in the final else.
			if (mailRow.type_request == 13 && (procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptActivityMonitoring)) || parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptActivityMonitoring))))
			{
				reportString = string.Format(
					"{0} направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.",
					!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty).Trim();
			}
			else if (!mailRow.Istype_requestNull() && mailRow.type_request == 11)
			{
				if (procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AVActivityMonitoring)) || parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AVActivityMonitoring)))
				{
					reportString = string.Format(
						"{0} направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.",
						!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty).Trim();
				}
				else if (
					procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CaretakerActivityMonitoring)) || parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CaretakerActivityMonitoring)))
				{
					reportString = string.Format(
						"{0} направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.",
						!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty).Trim();
				}
				else if (mailRow.IssenderNull())
				{
					reportString = string.Format(
						"{0} направлен {1} об имеющемся имуществе должника",
						!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty, mailRow.document_name).Trim();
				}
				else
				{
					reportString = string.Format(
						"{0} направлен запрос об имеющемся имуществе должника руководителю должника {1}</td>",
						!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty, StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Imeniltelniy)).Trim();
				}
			}
			else
			{
				// Example: with no send date, no sender and document name X, the format gives "
				// направлен X об имеющемся имуществе должника  ". Trim and the capitalisation
				// below turn it into "Направлен X об имеющемся имуществе должника". With a sender,
				// the word "запрос" replaces X, followed by "в" and the sender through
				// Padezh.Predlojney.
				reportString = string.Format("{0} направлен {1} об имеющемся имуществе должника {2} {3}",
					!mailRow.Issend_dateNull() ? mailRow.send_date.ToShortDateString() : string.Empty, mailRow.IssenderNull() ? mailRow.document_name : "запрос", mailRow.IssenderNull() ? string.Empty : "в", mailRow.IssenderNull() ? string.Empty : StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Predlojney)).Trim();
			}

			// Only undated text begins with a lowercase word, so capitalisation is limited to that
			// case. Dated text starts with the digits of the date.
			if (mailRow.Issend_dateNull())
			{
				if (!string.IsNullOrEmpty(reportString))
				{
					reportString = reportString.First().ToString().ToUpper() + reportString.Substring(1);
				}
			}

			return reportString;
		}

		/// <summary>
		/// Builds text that starts with a capital letter and has no date. The wording is chosen by
		/// casting type_request to DBCommon.RequestTypeEnum.
		/// </summary>
		private string Get3991UpdateStringMailOut(ManagerProcedureDS.ManagerProcedureRow procedureRow, MailOutDS.MailOutRow mailRow)
		{
			Guid procedure_id = procedureRow.procedure_id;

			Guid parent_id = procedureRow.Isp_parent_idNull() ? Guid.Empty : procedureRow.p_parent_id;

			string reportString = string.Empty;

			if (mailRow.Istype_requestNull())
				return reportString;

			int type_request = mailRow.type_request;

			// Any integer casts without error. Values that match no named member end up in the
			// default branch.
			DBCommon.RequestTypeEnum requestType = (DBCommon.RequestTypeEnum)type_request;

			switch (requestType)
			{
				case DBCommon.RequestTypeEnum.ZaprosOIsklPravah:
					reportString =
						$"Направлен запрос об имеющихся у должника исключительных правах на результаты интеллектуальной деятельности в {(mailRow.IssenderNull() ? string.Empty : StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Predlojney))}";
					break;
				case DBCommon.RequestTypeEnum.Bankovskaya:
					reportString =
						$"Направлен запрос в {(mailRow.IssenderNull() ? string.Empty : StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Predlojney))} о наличии денежных средств на счете";
					break;
				case DBCommon.RequestTypeEnum.ZaprosRukovoditel:
					if (procedure_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.AVActivityMonitoring) || parent_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.AVActivityMonitoring))
					{
						reportString =
							"Направлено уведомление органам управления должника об ограничениях и обязанностях должника в ходе наблюдения в соответствии со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника.";
					}
					else if (procedure_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.CaretakerActivityMonitoring) || parent_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.CaretakerActivityMonitoring))
					{
						reportString =
							"Направлен запрос руководителю должника с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу бухгалтерской и иной документации должника, печатей, штампов, материальных и иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ.";
					}
					else
					{
						reportString =
							$"Направлен запрос об имеющемся имуществе должника руководителю должника {(mailRow.IssenderNull() ? string.Empty : StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Imeniltelniy))}";
					}
					break;
				case DBCommon.RequestTypeEnum.ZaprosFinAssistant:
					// For other procedures this case leaves the string empty. The row's text is
					// then cleared and its include_report stays as loaded.
					if (procedure_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptActivityMonitoring) || parent_id == DBCommon.GetGuid(DBCommon.ManagerProcedureType.BankruptActivityMonitoring))
					{
						reportString =
							"Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, ценных бумаг, товарно-материальных и иных ценностей.";
					}
					break;

				case DBCommon.RequestTypeEnum.None:
					reportString = "Направлен";
					// The verb ending follows the document name. A name containing "заявка" gives
					// "Направлена", one containing "запрос" keeps "Направлен", and any other gets
					// "Направлено". The "заявка" test wins when both words appear.
					if (mailRow.document_name.ToLower().Contains("заявка"))
					{
						reportString += "а";
					}
					else if (!mailRow.document_name.ToLower().Contains("запрос"))
					{
						reportString += "о";
					}

					reportString += $" {mailRow.document_name}";

					// A null sender is checked before Trim, so untyped requests without a sender
					// simply omit the place.
					if (!mailRow.IssenderNull() && !string.IsNullOrEmpty(mailRow.sender.Trim()))
					{
						reportString += $" в {StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Predlojney)}";
					}
					break;
				default:
					reportString = "Направлен запрос об имеющемся имуществе должника";

					// A blank or whitespace-only sender adds no " в" clause, so the text ends
					// after the generic phrase.
					if (!mailRow.IssenderNull() && !string.IsNullOrEmpty(mailRow.sender.Trim()))
					{
						reportString += $" в {StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Predlojney)}";
					}
					break;
			}

			return reportString;
		}

		/// <summary>
		/// Builds the text for an incoming record that answers an outgoing request found through
		/// reply_id. With no link it returns an empty string. If the linked request row is missing,
		/// it also returns an empty string and logs an error.
		/// </summary>
		private string Get396UpdateStringMailIn(ManagerProcedureDS.ManagerProcedureRow procedureRow, MailDS.MailInRow mailRow, DebtorData.DebtorFullInfo debtor)
		{
			if (mailRow.Isreply_idNull()) return string.Empty;

			MailOutDS outDS = MailOutBO.GetById(mailRow.reply_id);

			// A null result and an empty MailOut table are treated alike, as a missing request.
			if (outDS == null || outDS.MailOut.Count == 0)
			{
				log.ErrorFormat("Для входящего с ID: {0} есть связь с исходящим запросом ID: {1}, но самой записи нет...", mailRow.mail_id, mailRow.reply_id);
				return string.Empty;
			}

			string reportString = string.Empty;

			//ВАЖНО: тут немного по-другому: текст должен быть вида "Получен ответ от ...", а не "Получен ответ на запрос от ..."
			//      это зависит от типа исходящего запроса, откуда пришел ответ

			//типы        запрос руководителю должника – 11, запрос финансового управляющего – 13
			if (!outDS.MailOut[0].Istype_requestNull() && (outDS.MailOut[0].type_request == 13 || outDS.MailOut[0].type_request == 11))
			{
				// должник
				string debtorName = debtor.FullNameGenetive;

				// Replies to request types 11 and 13 name the debtor through FullNameGenetive
				// rather than the sender. Notes, when present, follow after a comma.
				reportString = string.Format(
					"{0} получен ответ от {1}{2}",
					!mailRow.Isreceipt_dateNull() ? mailRow.receipt_date.ToShortDateString() : string.Empty, debtorName,
					!mailRow.IsnotesNull() ? ", который содержит следующие сведения: " + mailRow.notes : string.Empty).Trim();
			}
			else
			{
				// Other replies name the sender through Padezh.Rod. An empty receipt date leaves a
				// leading space, which Trim removes.
				reportString = string.Format(
					"{0} получен ответ от {1}{2}",
					!mailRow.Isreceipt_dateNull() ? mailRow.receipt_date.ToShortDateString() : string.Empty,
					StringUtils.GetTextToPadezh(mailRow.sender, Padezh.Rod), !mailRow.IsnotesNull() ? ", который содержит следующие сведения: " + mailRow.notes : string.Empty).Trim();
			}

			// The same capitalisation rule as in the outgoing 3.96 text applies here, but it
			// depends on receipt_date.
			if (mailRow.Isreceipt_dateNull())
			{
				if (!string.IsNullOrEmpty(reportString))
				{
					reportString = reportString.First().ToString().ToUpper() + reportString.Substring(1);
				}
			}
			return reportString;
		}
	}
}
