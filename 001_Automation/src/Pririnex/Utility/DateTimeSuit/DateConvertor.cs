/*
 * Converts between Gregorian dates and Jalali (Persian) dates with integer day-count arithmetic.
 * Each direction turns its input into a day count from its own epoch year, 1600 or 979. It moves
 * between the two counts with a fixed 79-day offset, then splits the count back into year, month
 * and day with the month-length tables. Gregorian to Jalali returns
 * Automation.DateTimeSuit.PersianDate, and the reverse returns a DateTime.
 */
using System;

namespace Pririnex.Utility.DateTimeSuit
{
    internal static class DateConvertor // this class must be internal
    {
        #region CLR DateTime -> PersianDate

        internal static Automation.DateTimeSuit.PersianDate GregorianToJalali(int year, int month, int day)
        {
            int g_y = year - 1600;
            int g_m = month - 1;
            int g_d = day - 1;

            int j_day_no = 0;
            int j_np = 0;

            int j_y = 0;
            int j_m = 0;
            int j_d = 0;

            int i = 0;

            // Adds one day per leap year before g_y; for 1605, g_y = 5 gives 1825 + 2 - 1 + 1 =
            // 1827, which counts 1600 and 1604 as leap years.
            int g_day_no = 365 * g_y + ((g_y + 3) / 4) - ((g_y + 99) / 100) + ((g_y + 399) / 400);

            for (i = 0; i < g_m; ++i)
                g_day_no += gregorianDaysInMonth[i];

            // Feb 29 is counted only when the month is after February in a leap year.
            if (g_m > 1 && ((g_y % 4 == 0 && g_y % 100 != 0) || (g_y % 400 == 0)))
            {
                /* leap and after Feb */
                g_day_no++;
            }

            g_day_no += g_d;


            // The same 79 is added back in JalaliToGregorian, keeping the two directions inverse.
            j_day_no = g_day_no - 79;

            j_np = j_day_no / 12053;
            j_day_no %= 12053;

            j_y = 979 + 33 * j_np + 4 * (j_day_no / 1461);

            j_day_no %= 1461;

            // Within each 1461-day group the first year has 366 days and the rest have 365; e.g.
            // 400 gives one more year and day index 34.
            if (j_day_no >= 366)
            {
                j_y += (j_day_no - 1) / 365;
                j_day_no = (j_day_no - 1) % 365;
            }

            // The loop stops at month 12 even when more days remain, so a leap year's extra day
            // lands on Esfand 30. E.g. day index 40 becomes month 2, day 10.
            for (i = 0; (i < 11) && (j_day_no >= jalaliDaysInMonth[i]); ++i)
                j_day_no -= jalaliDaysInMonth[i];
            j_m = i + 1;
            j_d = j_day_no + 1;

            return new Automation.DateTimeSuit.PersianDate(j_y, j_m, j_d);
        }

        #endregion

        #region PersianDate -> CLR DateTime

        internal static DateTime JalaliToGregorian(int year, int month, int day)
        {
            int j_y = year - 979;
            int j_m = month - 1;
            int j_d = day - 1;
            int j_day_no;

            int i;
            int leap, gy, gm, gd;

            int g_day_no;

            // Month must be 1 to 12; larger values read past jalaliDaysInMonth.
            j_day_no = 365 * j_y + (j_y / 33) * 8 + (j_y % 33 + 3) / 4;
            for (i = 0; i < j_m; ++i)
                j_day_no += jalaliDaysInMonth[i];

            j_day_no += j_d;

            g_day_no = j_day_no + 79;

            gy = 1600 + 400 * (g_day_no / 146097); /* 146097 = 365*400 + 400/4 - 400/100 + 400/400 */
            g_day_no = g_day_no % 146097;

            leap = 1;
            // The first century of each 400-year cycle has 36525 days, because its first year is
            // leap, and later centuries have 36524. The decrement and increment line the count up,
            // and leap is cleared for the non-leap century year.
            if (g_day_no >= 36525)
            { /* 36525 = 365*100 + 100/4 */
                g_day_no--;
                gy += 100 * (g_day_no / 36524); /* 36524 = 365*100 + 100/4 - 100/100 */
                g_day_no = g_day_no % 36524;

                if (g_day_no >= 365)
                    g_day_no++;
                else
                    leap = 0;
            }

            gy += 4 * (g_day_no / 1461); /* 1461 = 365*4 + 4/4 */
            g_day_no %= 1461;

            if (g_day_no >= 366)
            {
                leap = 0;

                g_day_no--;
                gy += g_day_no / 365;
                g_day_no = g_day_no % 365;
            }

            // February gets 29 days only when leap is still 1.
            for (i = 0; g_day_no >= gregorianDaysInMonth[i] + ((i == 1 && leap == 1) ? 1 : 0); i++)
                g_day_no -= gregorianDaysInMonth[i] + ((i == 1 && leap == 1) ? 1 : 0);

            gm = i + 1;
            gd = g_day_no + 1;

            // DateTime throws if the computed year, month or day is outside its range.
            return new DateTime(gy, gm, gd);
        }

        #endregion

        #region consts
        private static int[] gregorianDaysInMonth = { 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31 };
        private static int[] jalaliDaysInMonth = { 31, 31, 31, 31, 31, 31, 30, 30, 30, 30, 30, 29 };
        #endregion
    }

    public class ConvertException : System.Exception
    {
        public ConvertException(string msg) : base(msg) { }
    }

    public class ParsingException : System.Exception
    {
        public ParsingException(string msg) : base(msg) { }
    }

    public class InvalidPersianDateException : System.Exception
    {
        public InvalidPersianDateException(string msg) : base(msg) { }
    }
}
