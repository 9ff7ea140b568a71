// Part of the Google Calendar stand-in: the event as its callers read it.
namespace GALRIRIX.GARTARO.Analytics.GoogleCalendarAPI.Models
{
    public class GoogleEvent
    {
        public string id { get; set; }
    }
}
