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

        public static string GetPersianShortDateString(DateTime date)
        {
            return PersianDate.FromGregorianDate(date).ToString();
        }
    }
}
