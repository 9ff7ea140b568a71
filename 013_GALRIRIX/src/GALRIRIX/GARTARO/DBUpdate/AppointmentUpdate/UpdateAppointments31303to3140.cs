using System;
using System.Data;
using GARTARO.Domain;

namespace GALRIRIX.GARTARO.DBUpdate.AppointmentUpdate
{
    /// <summary>
    /// Update step of versions 3.140 and 3.140.1: tasks get the status of their done mark, and an
    /// end date equal to their date where they have none.
    /// </summary>
    public class UpdateAppointments31303to3140
    {
        public static void UpdateAppointments3140(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDB.Major == 3 && versionDB.Minor == 140 && (versionDB.Build < 0 || versionDB.Build == 1))
                new UpdateAppointments31303to3140().Update(conn, updateTrans);
        }

        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE Appointments SET task_status = CASE WHEN done THEN @p0 ELSE @p1 END WHERE task_status IS NULL",
                (int)TaskStatus.Accomplished, (int)TaskStatus.Assigned);
            DBUpdateSql.Execute(conn, updateTrans, "UPDATE Appointments SET appointment_end_date = appointment_date WHERE appointment_end_date IS NULL");
        }
    }
}
