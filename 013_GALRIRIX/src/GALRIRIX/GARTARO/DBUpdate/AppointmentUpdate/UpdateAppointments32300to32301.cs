/*
 * Fills in task fields on existing Appointments rows for a database at version 3.230.1. It reads
 * the whole table inside the caller's transaction and resets each row's history to an empty JSON
 * array. A missing author is resolved from the linked manager procedure or debtor, and the author
 * is copied into the assignee. A missing end date defaults to the start date, and task_status is
 * set to 0. Procedure, user and debtor data come from the BO classes, and the changed rows go back
 * through one parameterized UPDATE in the same transaction.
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
    public class UpdateAppointments32300to32301
    {
        /// <summary>
        /// Enables the superuser rule: when set and a superuser is found, appointments linked to a
        /// manager procedure get the superuser as author.
        /// </summary>
        private readonly bool isEnterprise;

		private readonly ILog log = LogManager.GetLogger(typeof(UpdateAppointments32300to32301));

		public UpdateAppointments32300to32301(bool isEnterprise)
        {
            this.isEnterprise = isEnterprise;
        }

        /// <summary>
        /// Runs only when the stored version is exactly 3.230.1 (major 3, minor 230, build 1); any
        /// other version leaves the table as it is.
        /// </summary>
        public static void UpdateAppointmentsFrom32300To32301(Version versionDB, IDbConnection conn, IDbTransaction updateTrans, bool isEnterprise)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 230 && versionDB.Build == 1)
            {
				UpdateAppointments32300to32301 updateAppointments32300to32301 = new UpdateAppointments32300to32301(isEnterprise);
				updateAppointments32300to32301.Update(conn, updateTrans);
			}
        }

        public void Update(IDbConnection conn, IDbTransaction tr)
        {
			log.Info("Начало обновления данных о задачах");
			AppointmentDS appointments = GetAppointments(conn, tr);
			ManagerProcedureDS mp = ManagerProcedureBO.GetAll();
			ManagerDS managers = ManagerBO.GetAll();
			UserDS users = UserBO.GetAll();
			DeptorDS deptors = DeptorBO.GetAll(true);
			// The lookup sets are already loaded at this point; an empty table ends the update
			// with nothing written.
			if (appointments.Appointments.Count == 0)
				return;


			List<string> histories = new List<string>();
			// An empty List<string> serializes to "[]", so every row's history is replaced by an
			// empty JSON array.
			string jsonHistory = JsonConvert.SerializeObject(histories);
			UserDS.UserRow superUser = null;
			// A failure to get the superuser is only logged; superUser stays null and authors fall
			// back to the manager lookup below.
			if (isEnterprise)
			{
				try
				{
					UserPermissionController userPermissionController = new UserPermissionController(conn);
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
				// Rows that already have an author keep it; only a Guid.Empty author is resolved,
				// first through manproc_id, then through debtor_id.
				if (appointmentsRow.author_id == Guid.Empty)
				{
					if (!appointmentsRow.Ismanproc_idNull() && (appointmentsRow.manproc_id != Guid.Empty))
					{
						var _mp = mp.ManagerProcedure.FirstOrDefault(procedure => procedure.manproc_id == appointmentsRow.manproc_id);
						if (_mp != null)
						{
							Guid manager_id = _mp.manager_id;
							// The superuser is used only on this manager-procedure path; otherwise
							// the first user whose manager_id equals the procedure's manager
							// becomes author.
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
					// Tried only when the procedure path left the author empty: debtor row, then
					// the first manager procedure of that debtor, then the first user bound to its
					// manager; the superuser is not used here.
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

				// Copied even when no author was found, so such rows end with both ids equal to
				// Guid.Empty.
				appointmentsRow.assignee_id = appointmentsRow.author_id;
				DateTime d = appointmentsRow.appointment_date;

				if (appointmentsRow.Isappointment_end_dateNull())
				{
					appointmentsRow.appointment_end_date = d;
				}

				// Every row gets status 0 whatever its dates or done flag.
				appointmentsRow.task_status = 0;
			}

			UpdateAppointments(conn, tr, appointments);
			log.Info("Завершили обновление данных о задачах");
		}



		/// <summary>
		/// Mapping the adapter's default "Table" to "Appointments" makes Fill load rows into the
		/// typed Appointments table instead of a new table. Any failure is rethrown as BOException
		/// with the original as inner exception.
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
		/// Writes author, assignee, histories, status and end date back by appointment_id for rows
		/// changed in memory; the adapter runs the command once per modified row.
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
					// GetChanges returns null when no row is modified; an empty AppointmentDS then
					// lets Update run with nothing to send.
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
