using System;
using System.Collections.Generic;
using System.IO;

namespace GALRIRIX.GARTARO.SharpUtils.Actions
{
    /// <summary>
    /// Work calendars kept in the file storage: folder "WorkCalendars" under the storage root,
    /// one file "YYYY.txt" per year, twelve lines (January first), one character per day of the
    /// month: '1' a working day, '0' a day off.
    /// </summary>
    public class WorkCalendarManager
    {
        public const string CalendarsFolder = "WorkCalendars";

        List<WorkCalendarYear> _years = new List<WorkCalendarYear>();

        public WorkCalendarManager(string fmRoot)
        {
            string folder = Path.Combine(fmRoot ?? string.Empty, CalendarsFolder);
            if (!Directory.Exists(folder)) return;
            foreach (string file in Directory.GetFiles(folder, "*.txt"))
            {
                int year;
                if (int.TryParse(Path.GetFileNameWithoutExtension(file), out year))
                    _years.Add(new WorkCalendarYear(year, File.ReadAllLines(file)));
            }
        }

        public List<WorkCalendarYear> Years
        {
            get { return _years; }
        }

        /// <summary>
        /// Index of the year's calendar in Years, -1 when there is none.
        /// </summary>
        public int GetCalendarIndexByYear(int year)
        {
            return _years.FindIndex(y => y.Year == year);
        }
    }

    public class WorkCalendarYear
    {
        readonly string[] _months;

        public WorkCalendarYear(int year, string[] months)
        {
            Year = year;
            _months = months;
        }

        public int Year { get; private set; }

        /// <summary>
        /// Flags of the month's days, index = day - 1, true for a working day.
        /// </summary>
        public bool[] GetDaysForMonth(int month)
        {
            string line = month - 1 < _months.Length ? _months[month - 1].Trim() : string.Empty;
            bool[] days = new bool[DateTime.DaysInMonth(Year, month)];
            for (int i = 0; i < days.Length; i++)
                days[i] = i < line.Length ? line[i] == '1' : new DateTime(Year, month, i + 1).DayOfWeek != DayOfWeek.Saturday && new DateTime(Year, month, i + 1).DayOfWeek != DayOfWeek.Sunday;
            return days;
        }

        /// <summary>
        /// Numbers of the month's days off.
        /// </summary>
        public List<int> GetHolidaysInMonth(int month)
        {
            List<int> holidays = new List<int>();
            bool[] days = GetDaysForMonth(month);
            for (int i = 0; i < days.Length; i++)
                if (!days[i]) holidays.Add(i + 1);
            return holidays;
        }
    }
}
