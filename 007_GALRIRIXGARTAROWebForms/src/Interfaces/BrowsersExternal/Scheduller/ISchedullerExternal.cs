/*
 * GetHolidaysByDate matches the member on IAssembly. CheckGoogleCalendarAttach,
 * AttachToGoogleCalendar and GetSchedullerOptions match IExternalDataExchange in signature.
 */
namespace GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.Scheduller
{
    /// <summary>
    /// Script bridge; its members are those the application's forms implement for the page.
    /// </summary>
    public interface ISchedullerExternal
    {
        string GetProcedures();

        /// <summary>
        /// Takes the period as one string, whereas GetAppointmentsForMonth below takes year and
        /// month as ints.
        /// </summary>
        string GetAppointmentsForPeriod(string years);

        void SetSendToGoogleCalendarAll(string onType);

        void GoogleCalendarLogout();

        bool CheckGoogleCalendarAttach();

        void AttachToGoogleCalendar();

        string SyncWithGoogleCalendar();

        string GetSchedullerOptions();

        string GetAppointmentsForMonth(int year, int month);

        string GetAppointmentForDate(string data);

        /// <summary>
        /// Task writes return nothing, so the page cannot learn from the call whether they took
        /// effect.
        /// </summary>
        void UpdateTask(string json);

        void UpdateTaskReadStatus(string json);

        void CreateNewTask(string json);

        void DeleteTask(string json);

        string GetHolidaysByDate(int year, int month);

        void OpenKadArbitrUrl(string caseNumber);

        void OpenDocumentByUrl(string documentUrl);

        void ExportTasks(string exportOptions);

        string GetUserList();

        string GetCurrentUserId();

        string GetAppVersion();

        bool ShowUserList();

        /// <summary>
        /// These On handlers take no arguments and return nothing, so the host must read any state
        /// it needs by itself.
        /// </summary>
        void OnChangeDescriptionMode();

        void OnChangeAssignee();

        void OnChangeTaskStatus();

        void OnAcceptSendToGoogleCalendar();

        void OnSelectHistoryTab();
    }
}
