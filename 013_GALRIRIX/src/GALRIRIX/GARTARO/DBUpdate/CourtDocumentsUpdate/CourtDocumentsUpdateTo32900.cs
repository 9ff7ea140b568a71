/*
 * Clears the in_file_storage flag for court documents whose stored file is not in the expected
 * court-document subfolder of its procedure's storage folder. UpdateTo32900 first reads all
 * flagged rows into memory through GetListCourtDocs, then checks each path and issues a single-row
 * UPDATE, all on the caller's connection and transaction. Base folders are fetched once per
 * procedure and cached. A procedure whose check throws ArgumentException is skipped for the rest
 * of the run. The static entry point acts only when the database version is exactly 3.290 with no
 * build part.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using log4net;
using GALRIRIX.GARTARO.Common;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;

namespace GALRIRIX.GARTARO.DBUpdate.CourtDocumentsUpdate
{
    public class CourtDocumentsUpdateTo32900
    {
        /// <summary>
        /// Holds one row read from CourtDocuments; FilePath is null when the column is null.
        /// </summary>
        private class CourtDocumentRecord
        {
            public Guid CourtDocId { get; set; }
            public Guid ManprocId { get; set; }
            public string FilePath { get; set; }
        }

        public static void UpdateCourtDocumentsTo3290(System.Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Build is -1 when the version has only major and minor parts, so this matches 3.290
            // but not 3.290.0.
            if (versionDB.Major == 3 && versionDB.Minor == 290 && versionDB.Build < 0)
            {
                var courtDoc = new CourtDocumentsUpdateTo32900();
                courtDoc.UpdateTo32900(conn, updateTrans);
            }
        }

        public void UpdateTo32900(IDbConnection conn, IDbTransaction updateTrans)
        {
            _log.Info("Начало обновления признака \"в файловом хранилище\" у судебных актов 3.280.1 -- 3.290.");

            IEnumerable<CourtDocumentRecord> dataCds = this.GetListCourtDocs(conn, updateTrans);

            foreach (var dataCd in dataCds)
            {
                // Documents of a procedure that already failed once are not checked again and keep
                // their flag unchanged.
                if (_excludedManprocIds.Contains(dataCd.ManprocId))
                    continue;

                bool flagInBaseFolder = false;
                try
                {
                    flagInBaseFolder = this.CheckCourtDocInBaseFolder(dataCd.ManprocId, dataCd.FilePath);
                }
                catch (ArgumentException)
                {
                    // An ArgumentException from the check excludes the whole procedure, and its
                    // documents stay flagged. This includes the ArgumentNullException that
                    // Path.Combine throws when the base folder is null. Any other exception
                    // propagates and ends the update.
                    _excludedManprocIds.Add(dataCd.ManprocId);
                    continue;
                }

                // Only a negative result writes to the database; documents found in place are not
                // touched.
                if (!flagInBaseFolder)
                {
                    _log.InfoFormat("Судебный акт \"{0}\" снят признак \"в файловом хранилище\".", dataCd.FilePath);
                    this.UpdateCourtDoc(conn, updateTrans, dataCd.CourtDocId, flagInBaseFolder);
                }
            }

            _log.Info("Окончание обновления признака \"в файловом хранилище\" у судебных актов 3.280.1 -- 3.290.");
        }

        /// <summary>
        /// The whole result is read into a list before returning, so the reader is closed before
        /// UpdateTo32900 sends its UPDATE commands on the same connection.
        /// </summary>
        private IEnumerable<CourtDocumentRecord> GetListCourtDocs(IDbConnection conn, IDbTransaction trans)
        {
            List<CourtDocumentRecord> courts = new List<CourtDocumentRecord>();

            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append("SELECT id, manproc_id, file_path FROM CourtDocuments ");
            sqlBuilder.Append("WHERE in_file_storage = TRUE");

            try
            {
                IDbCommand cmd = conn.CreateCommand();
                cmd.CommandText = sqlBuilder.ToString();
                cmd.Transaction = trans;

                using (cmd)
                {
                    using (IDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            CourtDocumentRecord court = this.SetFieldsPackDataCds(reader);

                            courts.Add(court);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure in the query or while reading is rethrown as DBUpdateException, with
                // the original error as the inner exception.
                throw new DBUpdateException("Произошла ошибка при получении списка судебных актов с признаком нахождения в файловом хранилище, во время обновления базы данных до 3.29.0.0.", ex);
            }

            return courts;
        }

        private CourtDocumentRecord SetFieldsPackDataCds(IDataReader reader)
        {
            CourtDocumentRecord courtDoc = new CourtDocumentRecord();

            // Fields are matched by column name, not by position. A null file_path is read as a
            // null FilePath.
            for (int fieldIndex = 0; fieldIndex < reader.FieldCount; fieldIndex++)
            {
                switch (reader.GetName(fieldIndex))
                {
                    case "id":
                        courtDoc.CourtDocId = reader.GetGuid(fieldIndex);
                        break;
                    case "manproc_id":
                        courtDoc.ManprocId = reader.GetGuid(fieldIndex);
                        break;
                    case "file_path":
                        courtDoc.FilePath = reader.IsDBNull(fieldIndex) ? null : reader.GetString(fieldIndex);
                        break;
                }
            }
            return courtDoc;
        }

        /// <summary>
        /// Sets in_file_storage for one document by id inside the given transaction. Any error is
        /// wrapped in DBUpdateException.
        /// </summary>
        private void UpdateCourtDoc(IDbConnection conn, IDbTransaction trans, Guid id, bool inFileStorage)
        {
            StringBuilder sqlBuilder = new StringBuilder();
            sqlBuilder.Append("UPDATE CourtDocuments SET in_file_storage = @in_file_storage ");
            sqlBuilder.Append("WHERE id = @id");

            try
            {
                IDbCommand cmd = conn.CreateCommand();
                cmd.CommandText = sqlBuilder.ToString();
                AddParameter(cmd, "@in_file_storage", DbType.Boolean, inFileStorage);
                AddParameter(cmd, "@id", DbType.Guid, id);
                cmd.Transaction = trans;

                using (cmd)
                {
                    cmd.ExecuteNonQuery();
                }
                
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при обновлении признака нахождения судебного акта в файловом хранилище, во время обновления базы данных до 3.29.0.0.", ex);
            }
        }

        /// <summary>
        /// Returns true when the directory part of path equals the procedure's court-document
        /// folder, either as a full path or with AConnectedFMRoot removed. Example: base folder
        /// "D:\Store\P1" and AConnectedFMRoot "D:\Store" give "D:\Store\P1\&lt;sub&gt;" and
        /// "\P1\&lt;sub&gt;", and a stored path "\P1\&lt;sub&gt;\act.pdf" matches the second form.
        /// The comparison is ordinal and case-sensitive. A null path gives a null directory and
        /// therefore false.
        /// </summary>
        private bool CheckCourtDocInBaseFolder(Guid manprocId, string path)
        {
            string baseFolder = this.GetBaseFolderByManProcId(manprocId);
            string courtDocFolder = Path.Combine(baseFolder, "Определения суда");
            string courtDocPathWithoutServerAddress = courtDocFolder.Replace(Settings.Instance.AConnectedFMRoot, "");
            string folderFromPath = Path.GetDirectoryName(path);
            return (courtDocFolder == folderFromPath || courtDocPathWithoutServerAddress == folderFromPath);
        }

        /// <summary>
        /// Each procedure's folder is fetched from FileStorageBO once per run. A lookup that throws
        /// is not cached.
        /// </summary>
        private string GetBaseFolderByManProcId(Guid manprocId)
        {
            if (_dictManprocId_BaseFolder.ContainsKey(manprocId))
            {
                return _dictManprocId_BaseFolder[manprocId];
            }

            string baseFolder = FileStorageBO.GetFolderByManProcId(manprocId);
            _dictManprocId_BaseFolder.Add(manprocId, baseFolder);
            return baseFolder;
        }

        private void AddParameter(IDbCommand cmd, string paramName, DbType paramType, object paramValue)
        {
            IDbDataParameter dbParam = cmd.CreateParameter();
            dbParam.ParameterName = paramName;
            dbParam.DbType = paramType;
            dbParam.Value = paramValue;
            cmd.Parameters.Add(dbParam);
        }

        private log4net.ILog _log = LogManager.GetLogger(typeof(CourtDocumentsUpdateTo32900));
        /// <summary>
        /// Cache of base folders keyed by procedure id, filled by GetBaseFolderByManProcId.
        /// </summary>
        private readonly Dictionary<Guid, string> _dictManprocId_BaseFolder = new Dictionary<Guid, string>();
        /// <summary>
        /// Procedures whose path check threw ArgumentException; their remaining documents are
        /// skipped.
        /// </summary>
        private readonly HashSet<Guid> _excludedManprocIds = new HashSet<Guid>();
    }
}
