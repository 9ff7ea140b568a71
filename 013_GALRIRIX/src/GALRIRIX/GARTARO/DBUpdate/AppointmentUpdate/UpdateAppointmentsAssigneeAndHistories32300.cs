/*
 * Converts Appointments rows to the task model for a database whose stored version is 3.230 with
 * no build part. It reads the whole table inside the caller's transaction and resets histories to
 * an empty JSON array. A missing author is resolved from the linked manager procedure or debtor,
 * and the author is copied to the assignee. A missing end date defaults to the start date, and
 * task_status comes from the done flag and the end date measured against releaseDate. Changed rows
 * are saved with one parameterized UPDATE through a data adapter in the same transaction.
 */
using Newtonsoft.Json;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using System.Text;
using static GALRIRIX.GARTARO.Data.AppointmentDS;
using log4net;
using GARTARO.Data.CS.UserPermission;
using GARTARO.Domain;

namespace GALRIRIX.GARTARO.DBUpdate.AppointmentUpdate
{
    public class UpdateAppointmentsAssigneeAndHistories32300
    {
        /// <summary>
        /// Cut-off for task status: unfinished rows ending on or after it are Actual, earlier ones
        /// NotCompleted.
        /// </summary>
        private readonly DateTime releaseDate;
        /// <summary>
        /// When set and a superuser is found, appointments with a manager procedure get the
        /// superuser as author.
        /// </summary>
        private readonly bool isEnterprise;

		private readonly ILog log = LogManager.GetLogger(typeof(UpdateAppointmentsAssigneeAndHistories32300));

		public UpdateAppointmentsAssigneeAndHistories32300(DateTime releaseDate, bool isEnterprise)
        {
            this.releaseDate = releaseDate;
            this.isEnterprise = isEnterprise;
        }

        public static void Update32300(Version versionDB, IDbConnection conn, IDbTransaction updateTrans, DateTime releaseDate, bool isEnterprise)
        {
            // System.Version reports Build as -1 when only major and minor were given, so this
            // matches exactly 3.230; 3.230.0 or 3.230.1 does not run this update.
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build < 0)
            {
				UpdateAppointmentsAssigneeAndHistories32300 updateAppointmentsAssigneeAndHistories32300 = new UpdateAppointmentsAssigneeAndHistories32300(releaseDate, isEnterprise);
				updateAppointmentsAssigneeAndHistories32300.Update(conn, updateTrans);
			}
        }

        public void Update(IDbConnection connection, IDbTransaction updateTrans)
        {
			AppointmentDS appointments = GetAppointments(connection, updateTrans);
			ManagerProcedureDS mp = ManagerProcedureBO.GetAll();
			ManagerDS managers = ManagerBO.GetAll();
			UserDS users = UserBO.GetAll();
			DeptorDS deptors = DeptorBO.GetAll(true);
			// The lookup sets are already loaded here; an empty table returns before anything is
			// written.
			if (appointments.Appointments.Count == 0)
				return;


			List<string> histories = new List<string>();
			// Serializes to "[]"; every row's history is overwritten with this empty array.
			string jsonHistory = JsonConvert.SerializeObject(histories);
			UserDS.UserRow superUser = null;
			if (isEnterprise)
			{
				// Errors getting the superuser are only logged; superUser stays null and the
				// manager lookup is used instead.
				try
				{
					UserPermissionController userPermissionController = new UserPermissionController(connection);
					User userSuper = userPermissionController.GetSuperUser();
					superUser = users.User.FirstOrDefault(userRow => userRow.user_id == userSuper.Id);
				}
				catch (Exception ex)
				{
					log.ErrorFormat("Ошибка при получении суперпользователя: {0}", ex);
				}
			}
			foreach (AppointmentsRow appointmentsRow in appointments.Appointments)
			{
				appointmentsRow.histories = jsonHistory;
				// Existing authors are kept; an empty author is looked up first through
				// manproc_id, then through debtor_id.
				if (appointmentsRow.author_id == Guid.Empty)
				{

					if (!appointmentsRow.Ismanproc_idNull() && (appointmentsRow.manproc_id != Guid.Empty))
					{
						var _mp = mp.ManagerProcedure.FirstOrDefault(procedure => procedure.manproc_id == appointmentsRow.manproc_id);
						if (_mp != null)
						{
							Guid manager_id = _mp.manager_id;
							if (isEnterprise && superUser != null)
							{
								appointmentsRow.author_id = superUser.user_id;
							}
							else
							{
								UserDS.UserRow user = users.User.FirstOrDefault(userRow => (userRow.Ismanager_idNull() == false) && (userRow.manager_id == manager_id));
								if (user != null)
								{
									appointmentsRow.author_id = user.user_id;
								}
							}
						}
					}

					// Runs only if the procedure path found nobody; the superuser is not applied
					// here, only the first user of the debtor's first manager procedure.
					if ((!appointmentsRow.Isdebtor_idNull()) && (appointmentsRow.debtor_id != Guid.Empty) && (appointmentsRow.author_id == Guid.Empty) )
					{
						var deptor = deptors.Deptor.FirstOrDefault(row => row.deptor_id == appointmentsRow.debtor_id);
						if (deptor != null)
						{
							var _mp = mp.ManagerProcedure.FirstOrDefault(procedure => procedure.deptor_id == deptor.deptor_id);

							if (_mp != null)
							{
								Guid manager_id = _mp.manager_id;
								UserDS.UserRow user = users.User.FirstOrDefault(userRow => (userRow.Ismanager_idNull() == false) && (userRow.manager_id == manager_id));
								if (user != null)
								{
									appointmentsRow.author_id = user.user_id;
								}
							}
						}
					}
					
				}

				// Rows whose author stayed empty also get an empty assignee.
				appointmentsRow.assignee_id = appointmentsRow.author_id;
				DateTime d = appointmentsRow.appointment_date;

				if (appointmentsRow.Isappointment_end_dateNull())
				{
					appointmentsRow.appointment_end_date = d;
				}

				// Runs after the end-date default, so a row with no end date is judged by its
				// appointment_date.
				appointmentsRow.task_status = GetTaskStatus(appointmentsRow.appointment_end_date, appointmentsRow.type, appointmentsRow.done);
			}

			UpdateAppointments(connection, updateTrans, appointments);
		}

		/// <summary>
		/// The done flag takes priority over dates. Otherwise the end date is compared with
		/// releaseDate: an end date equal to releaseDate gives Actual, one a minute earlier gives
		/// NotCompleted.
		/// </summary>
		private int GetTaskStatus(DateTime end_date, int type, bool done)
		{
			if (done == true)
				return (int)TaskStatus.Accomplished; // выполнена
			if (end_date >= releaseDate)
			{
				return (int)TaskStatus.Actual;
			}
			else
			{
				return (int)TaskStatus.NotCompleted;
			}
		}


		/// <summary>
		/// Maps the adapter's default "Table" to the typed Appointments table so Fill loads into
		/// it; errors are rethrown as BOException wrapping the original.
		/// </summary>
		private AppointmentDS GetAppointments(IDbConnection connection, IDbTransaction updateTrans)
		{
			string sqlCommand = "SELECT * FROM Appointments";
			try
			{
				using (IDbCommand cmd = connection.CreateCommand())
				{
					cmd.CommandText = sqlCommand;
					cmd.Transaction = updateTrans;
					IDbDataAdapter ada = connection.GetAdapter();
					ada.TableMappings.Add("Table", "Appointments");
					ada.SelectCommand = cmd;
					AppointmentDS ds = new AppointmentDS();
					ada.Fill(ds);
					return ds;
				}
			}
			catch (Exception e)
			{
				throw new BOException("Произошла ошибка при получении задач из раздела Планирование", e);
			}
		}
		/// <summary>
		/// Writes author, assignee, histories, status and end date back by appointment_id, only for
		/// rows modified in memory; the adapter runs the command once per such row.
		/// </summary>
		private void UpdateAppointments(IDbConnection connection, IDbTransaction updateTrans, AppointmentDS ds)
		{
			StringBuilder str_str = new StringBuilder();

			str_str.Append("UPDATE Appointments SET ");
			str_str.Append("author_id=@author_id, ");
			str_str.Append("assignee_id=@assignee_id, ");
			str_str.Append("histories=@histories, ");
			str_str.Append("task_status=@task_status, ");
			str_str.Append("appointment_end_date=@appointment_end_date ");
			str_str.Append("WHERE ");
			str_str.Append("appointment_id = @appointment_id ");


			try
			{
				using (IDbCommand cmd = connection.CreateCommand())
				{
					cmd.CommandText = str_str.ToString();
					cmd.Transaction = updateTrans;
					cmd.AddParameterWithoutValue("@author_id", DbType.Guid, 0, "author_id");
					cmd.AddParameterWithoutValue("@assignee_id", DbType.Guid, 0, "assignee_id");
					cmd.AddParameterWithoutValue("@histories", DbType.String, 0, "histories");
					cmd.AddParameterWithoutValue("@task_status", DbType.Int32, 0, "task_status");
					cmd.AddParameterWithoutValue("@appointment_end_date", DbType.DateTime, 0, "appointment_end_date");
					cmd.AddParameterWithoutValue("@appointment_id", DbType.Guid, 0, "appointment_id");

					IDbDataAdapter ada = connection.GetAdapter();
					ada.TableMappings.Add("Table", "Appointments");
					ada.UpdateCommand = cmd;
					// A null result means nothing was modified; an empty AppointmentDS then makes
					// Update send nothing.
					AppointmentDS tds = (AppointmentDS)ds.GetChanges(DataRowState.Modified);
					if (tds == null)
					{
						tds = new AppointmentDS();
					}
					ada.Update(tds);
				}
			}
			catch (Exception e)
			{
				throw new BOException("Произошла ошибка при обновлении записей о мероприятиях раздела планирование", e);
			}
		}

	}
}
