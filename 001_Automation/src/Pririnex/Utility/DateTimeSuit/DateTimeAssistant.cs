using System;

namespace Pririnex.Utility.DateTimeSuit
{
    /// <summary>
    /// Helpers for packed yyyymmdd dates and date parts, used by PersianDate.
    /// </summary>
    public static class DateTimeAssistant
    {
        /// <summary>13981026 gives {1398, 10, 26}.</summary>
        public static int[] GetDateParts(int date)
        {
            return new int[] { date / 10000, date / 100 % 100, date % 100 };
        }

        public static int CompareDates(int date1, int date2)
        {
            return date1 == date2 ? 0 : (date1 > date2 ? 1 : -1);
        }

        public static DateDuration ComputeDateSubtractDuration(int days)
        {
            return new DateDuration(days / 365, days % 365 / 30, days % 365 % 30);
        }

        /// <summary>5 gives "05".</summary>
        public static string NormalizeDateTimePart(int part)
        {
            return part.ToString("00");
        }

        /// <summary>"1390/10/26" or "1390/10/26-13:15:16" with '/' gives 13901026.</summary>
        public static int ConvertDateToInt(string date, char seperatorChar)
        {
            string datePart = date.Trim().Split(' ')[0];
            if (seperatorChar != '-')
                datePart = datePart.Split('-')[0];
            string[] parts = datePart.Split(seperatorChar);
            return int.Parse(parts[0]) * 10000 + int.Parse(parts[1]) * 100 + int.Parse(parts[2]);
        }

        /// <summary>The days from the date from to the date to (both yyyy/mm/dd, Persian).</summary>
        public static int SubtractDates(string to, string from)
        {
            return (int)(DateTimeUtil.ToDateTime(to) - DateTimeUtil.ToDateTime(from)).TotalDays;
        }
    }
}
