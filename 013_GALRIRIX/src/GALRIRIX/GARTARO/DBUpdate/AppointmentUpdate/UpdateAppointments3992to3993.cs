/*
 * Removes duplicate appointments imported from Google Calendar. Rows are grouped by
 * google_event_id. In each group of two or more, one row is kept and the rest are deleted one by
 * one through AppointmentBO. Rows without an event id are never touched.
 */
using log4net;
using GALRIRIX.GARTARO.Data;
using GALRIRIX.GARTARO.Data.BO;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GALRIRIX.GARTARO.DBUpdate.AppointmentUpdate
{
    public class UpdateAppointments3992to3993
    {       
        private readonly ILog log = LogManager.GetLogger(typeof(UpdateAppointments3992to3993));

        public void Update(System.Data.IDbConnection connection)
        {
            AppointmentDS allAppointments = AppointmentBO.GetAll();
            if (allAppointments.Appointments.Count == 0)
                return;
            Dictionary<string, List<AppointmentDS.AppointmentsRow>> appointmentsWithSameGIudList = GetRowsWithSameGIdList(allAppointments.Appointments);
            RemoveSameApointments(appointmentsWithSameGIudList);
        }
        
        private Dictionary<string, List<AppointmentDS.AppointmentsRow>> GetRowsWithSameGIdList(IEnumerable<AppointmentDS.AppointmentsRow> allRows)
        {
            Dictionary<string, List<AppointmentDS.AppointmentsRow>> apppointmentsWithSameGId = new Dictionary<string, List<AppointmentDS.AppointmentsRow>>();
            foreach (var row in allRows)
            {
                // Null or empty event ids are skipped, so such rows never count as duplicates.
                if (string.IsNullOrEmpty(row.google_event_id))
                    continue;
                if (!apppointmentsWithSameGId.ContainsKey(row.google_event_id))
                {
                    List<AppointmentDS.AppointmentsRow> list = new List<AppointmentDS.AppointmentsRow>();
                    list.Add(row);
                    apppointmentsWithSameGId.Add(row.google_event_id, list);
                }
                else
                {
                    List<AppointmentDS.AppointmentsRow> li = apppointmentsWithSameGId[row.google_event_id];
                    li.Add(row);
                }
            }
            return apppointmentsWithSameGId;
        }
        
        private void RemoveSameApointments(Dictionary<string, List<AppointmentDS.AppointmentsRow>> sameApopintments)
        {
            log.Info("Удаление повторяющихся мероприятий, загруженных из Google календаря");
            foreach (var gEvId in sameApopintments.Keys)
            {
                var rows = sameApopintments[gEvId];
                // A group with a single row is left alone.
                if (rows.Count > 1)
                {
                    // The description logged is that of the group's first row before sorting by
                    // date.
                    log.InfoFormat("- Удаляем события \"{0}\" c google_event_id = {1} (будет удалено: {2})", rows.First().short_description, gEvId, rows.Count - 1);
                    rows = rows.OrderBy(x => x.appointment_date).ToList();
                    log.InfoFormat("-- Дата начала повторения: {0}", rows.First().appointment_date.ToString("dd.MM.yyyy"));
                    log.InfoFormat("-- Дата окончания повторения: {0}", rows.Last().appointment_date.ToString("dd.MM.yyyy"));

                    // The row kept is the latest one, unless it lies in the future; then it is the
                    // earliest row dated now or later. Example: dates now-2d, now+1d, now+5d keep
                    // now+1d and delete the other two; all-past dates keep the latest.
                    // FirstOrDefault cannot return null here because the last row itself passes
                    // the filter.
                    DateTime now = DateTime.Now;
                    var eventToSave = rows.Last();
                    if (eventToSave.appointment_date > now)
                    {
                        eventToSave = rows.Where(x => x.appointment_date >= now).FirstOrDefault();
                    }
                    log.InfoFormat("-- Оставляем событие на дату: {0}", eventToSave.appointment_date.ToString("dd.MM.yyyy"));
                    foreach(var row in rows)
                    {
                        // The kept row is matched by appointment_id, so every other row in the
                        // group is deleted.
                        if (row.appointment_id.CompareTo(eventToSave.appointment_id) == 0)
                            continue;
                        AppointmentBO.DeleteByID(row.appointment_id);
                    }
                    
                }
            }
            log.Info("Удаление повторяющихся событий завершено");
        }
    }
}
