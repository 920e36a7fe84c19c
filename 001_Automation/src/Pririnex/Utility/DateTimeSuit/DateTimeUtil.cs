using System;
using Automation.DateTimeSuit;

namespace Pririnex.Utility.DateTimeSuit
{
    /// <summary>
    /// Current date and time and Persian date strings (yyyy/mm/dd) built on PersianDate.
    /// </summary>
    public static class DateTimeUtil
    {
        public static DateTime GetCurrentDateLatin()
        {
            return DateTime.Now;
        }

        /// <summary>hh:mm:ss of now.</summary>
        public static string GetTime()
        {
            return DateTime.Now.ToString("HH:mm:ss");
        }

        /// <summary>"1403/09/25" gives "1403".</summary>
        public static string GetYear(string date)
        {
            return date.Trim().Split('/')[0];
        }

        /// <summary>The typed parts as yyyy/mm/dd ("1403", "9", "5" gives "1403/09/05"); without the separator yyyymmdd.</summary>
        public static string BuildDateFormat_long(string year, string month, string day, bool withSeparator)
        {
            string separator = withSeparator ? "/" : "";
            return (year ?? "").Trim().PadLeft(4, '0') + separator + (month ?? "").Trim().PadLeft(2, '0') + separator + (day ?? "").Trim().PadLeft(2, '0');
        }

        /// <summary>The Gregorian day of a Persian yyyy/mm/dd.</summary>
        public static DateTime ToDateTime(string persianDate)
        {
            return PersianDate.Parse(persianDate, '/').GregorianDate;
        }

        /// <summary>The Persian yyyy/mm/dd as a Gregorian date and time text.</summary>
        public static string ToGregorianDateTimeString(string persianDate)
        {
            return ToDateTime(persianDate).ToString();
        }

        /// <summary>Whether yyyy/mm/dd is a day of the Persian calendar.</summary>
        public static bool DateIsValid(string date)
        {
            string[] parts = (date ?? "").Trim().Split('/');
            int year, month, day;
            if (parts.Length != 3 || !int.TryParse(parts[0], out year) || !int.TryParse(parts[1], out month) || !int.TryParse(parts[2], out day)) return false;
            System.Globalization.PersianCalendar calendar = new System.Globalization.PersianCalendar();
            return year >= 1 && year <= 9378 && month >= 1 && month <= 12 && day >= 1 && day <= calendar.GetDaysInMonth(year, month);
        }

        /// <summary>"14:05:30" gives "14"; GetMinute "05", GetSecond "30".</summary>
        public static string GetHour(string time)
        {
            return TimePart(time, 0);
        }

        public static string GetMinute(string time)
        {
            return TimePart(time, 1);
        }

        public static string GetSecond(string time)
        {
            return TimePart(time, 2);
        }

        private static string TimePart(string time, int index)
        {
            string[] parts = (time ?? "").Trim().Split(':');
            return parts.Length > index ? parts[index] : "0";
        }

        /// <summary>"1403/09/25" gives "09".</summary>
        public static string GetMonth(string date)
        {
            string[] parts = date.Trim().Split('/');
            return parts.Length > 1 ? parts[1] : string.Empty;
        }

        /// <summary>"1403/09/25" gives "25".</summary>
        public static string GetDay(string date)
        {
            string[] parts = date.Trim().Split('/');
            return parts.Length > 2 ? parts[2] : string.Empty;
        }

        /// <summary>A year typed short ("05") in full ("1405"), taking the missing digits from this year.</summary>
        public static string GetYearFixed(string year)
        {
            year = (year ?? "").Trim();
            string now = PersianDate.Now.Year.ToString();
            return year.Length >= 4 ? year : now.Substring(0, 4 - year.Length) + year;
        }

        /// <summary>Puts the year (four digits with fullYear, else two), month and day of yyyy/mm/dd (empty: today, as a new letter's registration date) in their boxes.</summary>
        public static void Date_SetControls(ref System.Web.UI.WebControls.TextBox year, ref System.Web.UI.WebControls.TextBox month, ref System.Web.UI.WebControls.TextBox day, string date, bool fullYear)
        {
            if (string.IsNullOrEmpty(date)) date = GetCurrentFarsiDate();
            year.Text = fullYear ? GetYear(date) : GetYear(date).Substring(2);
            month.Text = GetMonth(date);
            day.Text = GetDay(date);
        }

        /// <summary>Today as yyyy/mm/dd in the Persian calendar.</summary>
        public static string GetCurrentFarsiDate()
        {
            return GetPersianShortDateString(GetCurrentDateLatin());
        }

        /// <summary>"1403/09/25" in words: weekday, day, month name and year.</summary>
        public static string ToWritten(string date)
        {
            return PersianDate.Parse(date, '/').ToLongString();
        }

        public static string GetPersianShortDateString(DateTime date)
        {
            return PersianDate.FromGregorianDate(date).ToString();
        }
    }
}
