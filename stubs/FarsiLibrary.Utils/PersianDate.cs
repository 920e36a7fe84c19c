// Stand-in for FarsiLibrary.Utils, written for this project from its callers (011's notices):
// a Persian calendar date and its conversion to a Gregorian DateTime, on PersianCalendar.
using System;
using System.Globalization;

namespace FarsiLibrary.Utils
{
    public class PersianDate
    {
        public PersianDate(int year, int month, int day)
        {
            Year = year;
            Month = month;
            Day = day;
        }

        public PersianDate(PersianDate date) : this(date.Year, date.Month, date.Day) { }

        public int Year { get; }
        public int Month { get; }
        public int Day { get; }
    }

    public static class PersianDateConverter
    {
        public static DateTime ToGregorianDateTime(PersianDate date)
        {
            return new PersianCalendar().ToDateTime(date.Year, date.Month, date.Day, 0, 0, 0, 0);
        }
    }
}
