/*
 * Rewrites the file paths stored in CourtDocuments during a database upgrade. The static entry
 * point runs the work only for database version 4.400 with no build part. UpdateTo4400 loads every
 * court document with a non-empty path, plus procedure data keyed by procedure id. It normalises
 * each stored path against the connected root folder and compares it with that procedure's active
 * and archive folders. Matches are rewritten to a relative path under "Определения суда" and
 * flagged as in file storage; other changed paths are saved with the flag cleared. All queries
 * share the constructor's connection and transaction, and failures are rethrown as
 * DBUpdateException.
 */
using log4net;
using GALRIRIX.GARTARO.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.CourtDocumentsUpdate
{
	/// <summary>
	/// Класс, который обновляет путь к файлу в судебных актах.
	/// </summary>
	public class CourtDocumentsUpdateTo4400
	{
		private ILog _log = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo4400));

		/// <summary>
		/// The connection and transaction come from the caller, and every command here is enlisted
		/// in _trans; this class never opens, commits or disposes either of them.
		/// </summary>
		private IDbConnection _conn;
		private IDbTransaction _trans;
		public CourtDocumentsUpdateTo4400(IDbConnection conn, IDbTransaction tr)
		{
			_conn = conn;
			_trans = tr;
		}

		/// <summary>
		/// Version.Build is -1 when a version is created without a build part, so Build &lt; 0
		/// selects exactly "4.400"; "4.400.0" or any other version makes the call do nothing. Any
		/// exception from the update is wrapped with a message, and the original is kept as the
		/// inner exception.
		/// </summary>
		public static void UpdateCourtDocumentsTo4400(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
		{
			if (versionDB.Major == 4 && versionDB.Minor == 400 && versionDB.Build < 0)
			{
				CourtDocumentsUpdateTo4400 helper = new CourtDocumentsUpdateTo4400(conn, updateTrans);
				try
				{
					helper.UpdateTo4400();
				}
				catch (Exception ex)
				{
					throw new DBUpdateException("Произошла ошибка при обновлении путей судебных актов до 4.4.", ex);
				}
			}
		}
		/// <summary>
		/// Класс, идентифицирующий судебные акты.
		/// </summary>
		private class CourtDocumentRecord
		{
			public Guid CourtDocId { get; set; }
			public Guid ManprocId { get; set; }
			public string FilePath { get; set; }
		}
		/// <summary>
		/// Класс, идентифицирующий процедуру.
		/// </summary>
		private class ProcedureInfo
		{
			public Guid ManprocId { get; set; }
			public string DebtorName { get; set; }
			public string ProcedureTypeName { get; set; }
			public string ManagerShortName { get; set; }
			public bool IsClosed { get; set; }
		}
		/// <summary>
		/// Выполняет обновление путей судебных актов.
		/// </summary>
		public void UpdateTo4400()
		{
			_log.Info("Начало обновления по судебным актам до 4.4.0.0..");

			// Documents are read fully into a list before any UPDATE runs, so their reader is
			// closed before the same connection issues update commands.
			var courtDocs = GetCourtDocsDataForUpdate();
			var manprocByIds = GetManagerProceduresIdentification();
			var connectedFmRoot = Settings.Instance.AConnectedFMRoot;
			foreach (var courtDoc in courtDocs)
			{
				// Documents are left untouched when their procedure is absent from the lookup, for
				// instance because an inner join found no debtor, procedure type or manager. They
				// are also left untouched when the manager has no short name.
				if (!manprocByIds.ContainsKey(courtDoc.ManprocId)) continue;
				var managerProcedureInfo = manprocByIds[courtDoc.ManprocId];
				if (string.IsNullOrEmpty(managerProcedureInfo.ManagerShortName))
					continue;

				// Example: root D:\FM, short name "L FM", debtor "Alpha", type "KP" give activeDir
				// D:\FM\Документы L FM\Alpha, KP and archDir D:\FM\Документы L FM\Архив\Alpha, KP.
				// The debtor name is cut to 100 characters before the type is appended, so a long
				// name cannot push out the type.
				var managerDir = $"Документы {managerProcedureInfo.ManagerShortName}";
				managerDir = TrimAndCleanPath(managerDir);
				var procDir = $"{TrimAndCleanPath(managerProcedureInfo.DebtorName, 100)}, {managerProcedureInfo.ProcedureTypeName}";
				procDir = TrimAndCleanPath(procDir);
				var archDir = Path.Combine(connectedFmRoot, managerDir, "Архив", procDir);
				var activeDir = Path.Combine(connectedFmRoot, managerDir, procDir);
				string fileName = null;
				// A single leading backslash means the path is relative to the connected root, so
				// "\Docs\a.pdf" becomes D:\FM\Docs\a.pdf. The backslash is stripped first because
				// Path.Combine discards the root when the second part is rooted. A double
				// backslash marks a UNC path, which Path.IsPathRooted treats as rooted, so it goes
				// to the next branch and is only cleaned.
				if (!courtDoc.FilePath.StartsWith(@"\\") && courtDoc.FilePath.StartsWith(@"\"))
				{
					// если в нем есть слеш в начале, то это путь от корня подключенной папки
					fileName = courtDoc.FilePath.Substring(1);
					fileName = TrimAndCleanPath(fileName);
					fileName = Path.Combine(connectedFmRoot, fileName);
				}
				else if (Path.IsPathRooted(courtDoc.FilePath))
				{
					// если это абсолютный путь, начинающийся например с "C:\", то только очищаем его
					fileName = courtDoc.FilePath;
					fileName = TrimAndCleanPath(fileName);
				}
				else
				{
					// Relative paths such as "Docs\a.pdf" are resolved against the connected root.
					fileName = courtDoc.FilePath;
					fileName = TrimAndCleanPath(fileName);
					fileName = Path.Combine(connectedFmRoot, fileName);
				}

				// Contains is an ordinal, case-sensitive substring test, so a path that differs
				// from the computed folders only in letter case does not match. On a match only
				// the file name is kept: D:\FM\Документы L FM\Alpha, KP\a.pdf is stored as
				// Определения суда\a.pdf with in_file_storage true.
				if (fileName.Contains(activeDir) || fileName.Contains(archDir))
				{
					fileName = Path.Combine("Определения суда", Path.GetFileName(fileName));
					UpdateCourtdocFlagAndFilePath(courtDoc.CourtDocId, true, fileName);
				}
				else
				{
					// An unmatched document is written only when normalisation changed the stored
					// text, for example when a relative path now carries the root prefix; its flag
					// is then set to false.
					if (courtDoc.FilePath != fileName)
					{
						UpdateCourtdocFlagAndFilePath(courtDoc.CourtDocId, false, fileName);
					}
				}
			}
			_log.Info("..Конец обновления по судебным актам до 4.4.0.0.");
		}

		/// <summary>
		/// Returns the first maxLength characters, or the value unchanged when it is null or short
		/// enough; no characters are removed here.
		/// </summary>
		private string TrimAndCleanPath(string value, int maxLength)
		{
			if (value != null && value.Length > maxLength)
			{
				return value.Substring(0, maxLength);
			}
			return value;
		}
		/// <summary>
		/// Удаляет недопустимые символы из строки пути
		/// </summary>
		/// <param name="path"> исходный путь </param>
		/// <returns> очищенный путь </returns>
		private string TrimAndCleanPath(string path)
		{
			// Null becomes an empty string. Only outer whitespace is trimmed, while invalid path
			// characters are removed anywhere in the string. Separators and the drive colon are
			// not in that set, so they survive.
			var pathValue = path == null ? "" : path;
			StringBuilder builder = new StringBuilder(pathValue.Trim());

			foreach (var c in Path.GetInvalidPathChars()) builder.Replace(c.ToString(), "");

			return builder.ToString();
		}

		/// <summary>
		/// Получает данные, идентифицирующие управляющего и процедуру.
		/// </summary>
		/// <returns></returns>
		private Dictionary<Guid, ProcedureInfo> GetManagerProceduresIdentification()
		{
			var result = new Dictionary<Guid, ProcedureInfo>();
			StringBuilder sqlText = new StringBuilder();

			// The inner joins drop procedures that lack a matching debtor, procedure type or
			// manager row. There is no WHERE clause, so closed procedures are read as well.
			sqlText.Append("SELECT MP.manproc_id, D.name, P.shortname, M.lastname, M.firstname, M.middlename, MP.closed FROM ((ManagerProcedure MP ");
			sqlText.Append("INNER JOIN Deptor D ON D.deptor_id = MP.deptor_id) ");
			sqlText.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id) ");
			sqlText.Append("INNER JOIN Manager M ON M.manager_id = MP.manager_id ");

			try
			{
				IDbCommand command = _conn.CreateCommand();
				command.CommandText = sqlText.ToString();
				command.Transaction = _trans;
				using (command)
				{
					using (IDataReader dr = command.ExecuteReader())
					{
						while (dr.Read())
						{
							var managerProcedureId = new ProcedureInfo();
							string lastName = null;
							string firstName = null;
							string middleName = null;
							int i = 0;

							while (i < dr.FieldCount)
							{
								// A NULL column leaves the property at its default: Guid.Empty, a
								// null string or false.
								if (dr.IsDBNull(i))
								{
									// когда в бд попадается NULL, то нечего конвертировать и устанавливать, только перейти к след. полю
								}
								else
								{
									var colName = dr.GetName(i);
									switch (colName)
									{
										case "manproc_id":
											managerProcedureId.ManprocId = dr.GetGuid(i);
											break;
										case "name":
											managerProcedureId.DebtorName = dr.GetString(i);
											break;
										case "shortname":
											managerProcedureId.ProcedureTypeName = dr.GetString(i);
											break;
										case "lastname":
											lastName = dr.GetString(i);
											break;
										case "firstname":
											firstName = dr.GetString(i);
											break;
										case "middlename":
											middleName = dr.GetString(i);
											break;
										case "closed":
											managerProcedureId.IsClosed = dr.GetBoolean(i);
											break;
									}
								}
								i++;
							}

							// The short name is the last name followed by initials: L, F, M give
							// "L FM", and without a middle name "L F". Without a last or first
							// name it stays null, and the caller then skips that procedure's
							// documents.
							if (!string.IsNullOrEmpty(lastName) && !string.IsNullOrEmpty(firstName) && !string.IsNullOrEmpty(middleName))
							{
								managerProcedureId.ManagerShortName = $"{lastName} {firstName[0]}{middleName[0]}";
							}
							else if (!string.IsNullOrEmpty(lastName) && !string.IsNullOrEmpty(firstName))
							{
								managerProcedureId.ManagerShortName = $"{lastName} {firstName[0]}";
							}
							// Dictionary.Add throws on a repeated procedure id; the catch below
							// rewraps that as DBUpdateException, which fails the whole update.
							result.Add(managerProcedureId.ManprocId, managerProcedureId);
						}
					}
				}
				return result;
			}
			catch (Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при получении данных идентифицирующих процедуру, во время обновления базы данных до 4.4.0.0.", ex);
			}
		}

		/// <summary>
		/// Получает список судебных актов из БД
		/// </summary>
		/// <returns></returns>
		private IEnumerable<CourtDocumentRecord> GetCourtDocsDataForUpdate()
		{
			var result = new List<CourtDocumentRecord>();
			StringBuilder sqlText = new StringBuilder();

			sqlText.Append("SELECT id, manproc_id, file_path FROM CourtDocuments");

			try
			{
				IDbCommand command = _conn.CreateCommand();
				command.CommandText = sqlText.ToString();
				command.Transaction = _trans;
				using (command)
				{
					using (IDataReader dr = command.ExecuteReader())
					{
						while (dr.Read())
						{
							var courtDocument = AssignFetchValues(dr);
							// Rows with a NULL or empty file_path are dropped here, so
							// UpdateTo4400 can call string methods on FilePath without checks.
							if (!string.IsNullOrEmpty(courtDocument.FilePath))
							{
								result.Add(courtDocument);
							}
						}
					}
				}
				return result;
			}
			catch (Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при получении списка судебных актов, во время обновления базы данных до 4.4.0.0.", ex);
			}
		}
		/// <summary>
		/// Выделяет данные из ответа БД
		/// </summary>
		/// <param name="reader">строка ответа БД</param>
		/// <returns></returns>
		private CourtDocumentRecord AssignFetchValues(IDataReader reader)
		{
			var result = new CourtDocumentRecord();
			for (int i = 0; i < reader.FieldCount; i++)
			{
				switch (reader.GetName(i))
				{
					case "id":
						result.CourtDocId = reader.GetGuid(i);
						break;
					case "manproc_id":
						result.ManprocId = reader.GetGuid(i);
						break;
					case "file_path":
						// Only file_path is checked for NULL; leaving FilePath null lets the
						// caller's emptiness filter discard the row.
						if (!reader.IsDBNull(i))
						{
							result.FilePath = reader.GetString(i);
						}
						break;
				}
			}
			return result;
		}
		/// <summary>
		/// Обновляет признак нахождения судебного акта в файловом хранилище и путь к файлу, таблица CourtDocuments
		/// </summary>
		/// <param name="courtDocId"> ид судебного акта </param>
		/// <param name="setInFlag"> признак нахождения в файловом хранилище </param>
		/// <param name="filePath"> путь к файлу </param>
		private void UpdateCourtdocFlagAndFilePath(Guid courtDocId, bool setInFlag, string filePath)
		{
			StringBuilder sqlText = new StringBuilder();

			// Values are passed as parameters rather than concatenated into the SQL, so paths
			// containing quotes need no escaping.
			sqlText.Append("UPDATE CourtDocuments SET in_file_storage = @in_file_storage, file_path = @filepath ");
			sqlText.Append("WHERE id = @id");
			try
			{
				IDbCommand command = _conn.CreateCommand();
				command.CommandText = sqlText.ToString();
				AddInputParameter(command, "@in_file_storage", DbType.Boolean, setInFlag);
				AddInputParameter(command, "@filepath", DbType.String, filePath);
				AddInputParameter(command, "@id", DbType.Guid, courtDocId);
				// Enlisting in _trans keeps this write inside the caller's upgrade transaction
				// together with the preceding reads.
				command.Transaction = _trans;
				using (command)
				{
					command.ExecuteNonQuery();
				}
			}
			catch (Exception ex)
			{
				throw new DBUpdateException("Произошла ошибка при обновлении признака нахождения судебного акта в файловом хранилище, во время обновления базы данных до 4.4.0.0.", ex);
			}
		}
		/// <summary>
		/// Добавляет входной параметр в запрос
		/// </summary>
		/// <param name="command"> команда </param>
		/// <param name="name"> название параметра </param>
		/// <param name="plsqlType"> тип параметра в БД </param>
		/// <param name="value"> значение параметра </param>
		private void AddInputParameter(IDbCommand command, string name, DbType plsqlType, object value)
		{
			// The parameter is created through the command so it has the provider's own type. Its
			// name must match the placeholder in CommandText exactly.
			IDbDataParameter parameter = command.CreateParameter();
			parameter.ParameterName = name;
			parameter.DbType = plsqlType;
			parameter.Value = value;
			command.Parameters.Add(parameter);
		}

	}
}
