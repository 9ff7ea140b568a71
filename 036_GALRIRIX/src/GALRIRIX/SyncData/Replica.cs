/*
 * Runs two background operations on a file-based master database: creating a replica by copying
 * the master file and its data groups, and merging a replica's changes back. Each has its own
 * BackgroundWorker whose DoWork handler unpacks the argument and calls CreateReplica or Merge.
 * Both report progress at 0, 96 and 100, write start and end lines to LoggerMerge, and return
 * early once SuspendCancellationPending is set. A replica's connection string is the master's with
 * the file path swapped, and user folders are then copied in the matching direction. Static
 * helpers tell masters from replicas by their SYNC_ tables.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;
using System.Linq;
using System.Data;
using DbSync;
using App.Replication;
using App.ReplicaGroups;

namespace GALRIRIX.SyncData
{
	public class Replica
	{
		#region .Properties

		public string ConnectionMaster
		{
			get { return _connection_master; }
			protected set { _connection_master = value; }
		}

		public string FileDBMaster
		{
			get { return _file_db_master; }
			protected set { _file_db_master = value; }
		}

		public string RootFolderMaster
		{
			get { return _folder_root_master; }
			protected set { _folder_root_master = value; }
		}

		public string[] FoldersCopy
		{
			get { return _folders_copy; }
			protected set { _folders_copy = value; }
		}

		public Logger LoggerMerge
		{
			get { return _logger_merge; }
			protected set { _logger_merge = value; }
		}

		/// <summary>
		/// Filled by subclasses after this constructor; the same list instance is handed to
		/// LoggerMerge.
		/// </summary>
		public List<TableInfo> ListTableInfo
		{
			get { return _list_table_info; }
			protected set { _list_table_info = value; }
		}

		public BackgroundWorkerCreateReplica WorkerCreateReplica
		{
			get { return _worker_create_replica; }
			protected set { _worker_create_replica = value; }
		}

		public BackgroundWorkerSync WorkerMerge
		{
			get { return _background_worker_merge; }
			protected set { _background_worker_merge = value; }
		}

		/// <summary>
		/// Finder types passed to SyncDatabase in Merge; null unless a subclass or caller sets
		/// them.
		/// </summary>
		public Type[] CustomFindersConflicts
		{
			get { return _customFindersConflicts; }
			set { _customFindersConflicts = value; }
		}

		private string _connection_master;
		private string _file_db_master;
		private string _folder_root_master;
		private string[] _folders_copy;
		private Logger _logger_merge;
		private List<TableInfo> _list_table_info;
		private BackgroundWorkerCreateReplica _worker_create_replica;
		private BackgroundWorkerSync _background_worker_merge;
		private Type[] _customFindersConflicts;
		#endregion .Properties

		#region .Constructor

		public Replica(string file_db_master, string connection, string folder_root_master, string[] folders_copy)
		{
			FileDBMaster = file_db_master;
			ConnectionMaster = connection;
			RootFolderMaster = folder_root_master;
			FoldersCopy = folders_copy;

			// The list must exist before the logger is made, since Logger receives it here;
			// assigning a new list later would leave the logger holding the old one.
			ListTableInfo = new List<TableInfo>();
			LoggerMerge = new Logger(ListTableInfo);

			WorkerCreateReplica = createBackgroundWorker<BackgroundWorkerCreateReplica>(bwCreateReplica_DoWork);
			WorkerMerge = createBackgroundWorker<BackgroundWorkerSync>(bwMerge_DoWork);
		}

		/// <summary>
		/// Creates a T through its parameterless constructor, enables cancellation and progress
		/// reports, and attaches the handler.
		/// </summary>
		private T createBackgroundWorker<T>(DoWorkEventHandler do_work_event)
			where T : BackgroundWorker
		{
			var worker = Activator.CreateInstance<T>();
			worker.WorkerSupportsCancellation = true;
			worker.WorkerReportsProgress = true;
			worker.DoWork += do_work_event;

			return worker;
		}

		private void bwCreateReplica_DoWork(object sender, DoWorkEventArgs e)
		{
			// Expects a string array: the replica path first, then a settlement file path that may
			// be null or empty to skip that copy. The array needs at least two elements, since
			// args[1] is read.
			if (!(e.Argument is string[]) || string.IsNullOrEmpty(((string[])e.Argument)[0]))
			{
				throw new SyncException("Не указан файл для создания автономной базы");
			}
			var args = ((string[])e.Argument);
			CreateReplica(args[0], args[1]);
			// Tells RunWorkerCompleted the run was cancelled when a cancel was requested during
			// it.
			e.Cancel = WorkerCreateReplica.CancellationPending;
		}

		#endregion .Constructor

		#region .CreateReplica

		/// <summary>
		/// Refuses to run if the master file is missing or the master already has SYNC_ tables. It
		/// then overwrites file_replica with the master file, opens the copy and lets
		/// GroupedDatabase.CopyGroups do the data work with the catalogue, then copies the
		/// settlement file at 94 and user folders at 96.
		/// </summary>
		public void CreateReplica(string file_replica, string file_settlement=null)
		{
			if (!File.Exists(FileDBMaster))
			{
				throw new SyncException(string.Format("Не найден файл основной базы '{0}'", FileDBMaster));
			}
			if (!IsPossibleCreateReplica(ConnectionMaster))
			{
				throw new SyncException("Нельзя создать автономную базу от автономной базы");
			}

			WorkerCreateReplica.ReportProgress(0);
			CopyDatabase(FileDBMaster, file_replica);
			// Replace only changes the string if it contains FileDBMaster exactly as stored;
			// otherwise the master connection comes back unchanged.
			var connection_replica = ConnectionMaster.Replace(FileDBMaster, file_replica);

			using (var replica = new GroupedDatabase(connection_replica))
			{
				// Cancellation is checked between each stage, so an aborted run leaves a partly
				// built replica file behind.
				if (WorkerCreateReplica.SuspendCancellationPending) return;
				replica.ListTableInfo = ListTableInfo.ToArray();

				LoggerMerge.WriteLine(string.Format("Начало процесса создания автономной базы [{0}]:", DateTime.Now.ToStringDateAndTime()));
				replica.CopyGroups(WorkerCreateReplica, LoggerMerge);
				if (WorkerCreateReplica.SuspendCancellationPending) return;
				LoggerMerge.WriteLine(string.Format("Завершен процесс создания автономной базы [{0}].", DateTime.Now.ToStringDateAndTime()));
			}

			if (WorkerCreateReplica.SuspendCancellationPending) return;

			if (!string.IsNullOrEmpty(file_settlement))
			{
				WorkerCreateReplica.ReportProgress(94, "Копируется база населенных пунктов");
				copyFileSettlement(file_replica, file_settlement);
			}

			if (WorkerCreateReplica.SuspendCancellationPending) return;

			WorkerCreateReplica.ReportProgress(96, "Копируются пользовательствие документы");

			LoggerMerge.WriteLine(string.Empty);
			LoggerMerge.WriteLine(string.Format("Начало процесса копирования файлов [{0}]...", DateTime.Now.ToStringDateAndTime()));
			copyFiles(file_replica, true);
			LoggerMerge.WriteLine(string.Format("Завершен процесс копирования файлов [{0}].", DateTime.Now.ToStringDateAndTime()));

			if (WorkerCreateReplica.SuspendCancellationPending) return;

			WorkerCreateReplica.ReportProgress(100);
			GC.Collect();
		}

		private void copyFileSettlement(string fileReplica, string file_settlement)
		{
			// The settlement file goes beside the replica under its own name. File.Copy here does
			// not overwrite, so an existing file throws; that error, like any other copy error, is
			// logged and not rethrown.
			var path_settlemant = Path.Combine(Path.GetDirectoryName(fileReplica), Path.GetFileName(file_settlement));
			try
			{
				if (File.Exists(file_settlement))
				{
					File.Copy(file_settlement, path_settlemant);
				}
			}
			catch (Exception e)
			{
				_log.Error(e);
				LoggerMerge.WriteLine(string.Format(" - не удалось скопировать файл с базой данных населенных пунктов \"{0}\". Ошибка: {1}", Path.GetFileName(file_settlement), e.Message));
			}
		}

		private void copyFiles(string fileReplica, bool fromDbToReplica)
		{
			// Without a root folder or a folder list there is nothing to copy.
			if (string.IsNullOrEmpty(RootFolderMaster) || FoldersCopy == null || FoldersCopy.Length == 0)
				return;

			string root_folder_replica = Path.GetDirectoryName(fileReplica);
			// True copies from the master root into the replica's directory, as CreateReplica
			// does; false copies back for Merge.
			var fileSync = fromDbToReplica
				           	? new FileSync(RootFolderMaster, root_folder_replica, FoldersCopy, LoggerMerge)
				           	: new FileSync(root_folder_replica, RootFolderMaster, FoldersCopy, LoggerMerge);
			fileSync.Copy();
		}
		
		protected void CopyDatabase(string sourceFileName, string destFileName)
		{
			File.Copy(sourceFileName, destFileName, true);
		}
		
		#endregion .CreateReplica

		#region .Merge

		private void bwMerge_DoWork(object sender, DoWorkEventArgs e)
		{
			if (!(e.Argument is string) || string.IsNullOrEmpty((string)e.Argument))
			{
				throw new SyncException("Не указан файл автономной базы");
			}
			Merge((string)e.Argument);
			e.Cancel = WorkerMerge.CancellationPending;
		}

		/// <summary>
		/// Checks run in order: the file exists, the replica has a SYNC_ table for each of its
		/// tables, the master does not, and the database ids agree (always true in this class). The
		/// master SyncDatabase then gets the logger, catalogue and conflict finders before RunSync
		/// applies the replica's changes.
		/// </summary>
		public void Merge(string file_replica)
		{
			if (!File.Exists(file_replica))
			{
				throw new SyncException(string.Format("Не найден файл автономной базы '{0}'", file_replica));
			}
			
			var connection_replica = ConnectionMaster.Replace(FileDBMaster, file_replica);
			
			if (!IsReplica(connection_replica))
			{
				throw new SyncException("База не является автономной");
			}
			if (IsReplica(ConnectionMaster))
			{
				throw new SyncException("Подключенная основная база является автономной");
			}
			if (!this.EqualMasterIDAndReplicaID(connection_replica))
			{
				throw new SyncExceptionDiffDatabases();
			}
			
			WorkerMerge.ReportProgress(0);
			using (var master = new SyncDatabase(ConnectionMaster))
			{
				master.Logger = LoggerMerge;
				master.ListTableInfo = ListTableInfo.ToArray();
				master.CustomFindersConflicts = CustomFindersConflicts;

				using (var replica = new GroupedDatabase(connection_replica))
				{
					if (WorkerMerge.SuspendCancellationPending) return;
					replica.ListTableInfo = ListTableInfo.ToArray();

					LoggerMerge.WriteLine(string.Format("Начало процесса синхронизации данных [{0}]:", DateTime.Now.ToStringDateAndTime()));
					master.RunSync(replica,WorkerMerge);
					if (WorkerMerge.SuspendCancellationPending) return;
					LoggerMerge.WriteLine(string.Format("Завершен процесс синхронизации данных [{0}].", DateTime.Now.ToStringDateAndTime()));
				}
			}

			// Checked again once both databases are disposed, so a cancel during RunSync skips the
			// file copy.
			if (WorkerMerge.SuspendCancellationPending)
			{
				return;
			}

			WorkerMerge.ReportProgress(96, "Загрузка изменений по пользовательским документам");
			LoggerMerge.WriteLine(string.Empty);
			LoggerMerge.WriteLine(string.Format("Начало процесса синхронизации файлов [{0}]...", DateTime.Now.ToStringDateAndTime()));
			copyFiles(file_replica, false);
			LoggerMerge.WriteLine(string.Format("Завершен процесс синхронизации файлов [{0}].", DateTime.Now.ToStringDateAndTime()));
			if (WorkerMerge.SuspendCancellationPending) return;
			WorkerMerge.ReportProgress(100);
			GC.Collect();
		}
		
		#endregion .Merge

		#region .Functions

		/// <summary>
		/// A master must have no table whose name starts with SYNC_; StartsWith here is
		/// case-sensitive.
		/// </summary>
		public static bool IsPossibleCreateReplica(string connection_master)
		{
			var tables = UtilsDatabase.GetTables(connection_master);
			foreach (string table in tables)
			{
				if (table.StartsWith("SYNC_")) return false;
			}
			return true;
		}
		
		/// <summary>
		/// True when each table not starting with SYNC_ has a SYNC_ twin, matched
		/// case-insensitively. Example: Deptor with SYNC_Deptor gives true; adding Document without
		/// SYNC_Document gives false. With no such tables the result is true.
		/// </summary>
		public static bool IsReplica(string connection_replica)
		{
			var tables = UtilsDatabase.GetTables(connection_replica);
			string[] tableSyncs = tables.Where(t => !t.StartsWith("SYNC_")).ToArray();
			foreach (var t in tableSyncs)
			{
				if (tables.Count(x => String.Compare(x, "SYNC_" + t, true) == 0) == 0)
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// False if the replica connection cannot be opened or IsStructureMatch reports a different
		/// structure.
		/// </summary>
		public static bool ValidationCreatedReplica(string connection_master, string connection_replica)
		{
			using (var replica = new GroupedDatabase(connection_replica))
			{
				if (!replica.OpenConnection())
					return false;

				using (var master = new SyncDatabase(connection_master))
				{
					if (!master.IsStructureMatch(replica)) 
						return false;
				}

				return true;
			}
		}

		public static bool EqualMasterAndReplica(string connection_master, string connection_replica)
		{
			using (var replica = new GroupedDatabase(connection_replica))
			{
				((DatabaseSession)replica).OpenConnection();
				using (var master = new SyncDatabase(connection_master))
				{
					return master.IsStructureMatch(replica);
				}
			}
		}

		/// <summary>
		/// The default accepts any pair; GARTAROReplica overrides it to compare stored database
		/// ids.
		/// </summary>
		public virtual bool EqualMasterIDAndReplicaID(string connection_replica)
		{
			return true;
		}
		
		#endregion .Functions

		/// <summary>
		/// Static and protected, so subclasses log through it too.
		/// </summary>
		protected static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(Replica));
	}
}
