// Stand-in for the Google Calendar client (an outside service with its own sign-in): the account
// is never linked here, so nothing is authorized, a login is refused and no event is found.
using System;
using GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI.Models;

namespace GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI
{
    public class GoogleCalendarClient
    {
        private readonly Guid _userId;

        public GoogleCalendarClient(Guid userId)
        {
            _userId = userId;
        }

        public bool IsAuthorized()
        {
            return false;
        }

        public bool Login()
        {
            return false;
        }

        public void Logout()
        {
        }

        public GoogleEvent GetEventByICalUID(string calendarId, string iCalUID, bool showDeleted)
        {
            return null;
        }

        public void DeleteEvent(string calendarId, string eventId, bool sendNotifications)
        {
        }
    }
}
