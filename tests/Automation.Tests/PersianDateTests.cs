/*
 * Pins the date and time types of DateTimeSuit to fixed cases: PersianDate conversions, leap
 * years, day arithmetic, comparison, parsing and validation, then TimeDuration carrying and its
 * hhmmss integer form. A last test checks that Dabirkhaneha builds a new year's database name.
 * Each expectation is a literal, so a failing case shows the exact date or value involved.
 */
using System;
using Automation.DateTimeSuit;
using Pririnex.Utility.DateTimeSuit;
using Xunit;

namespace Automation.Tests
{
    public class PersianDateTests
    {
        /// <summary>
        /// The third row is the last day of a leap year: 1403 has an Esfand 30, which falls on
        /// 2025-03-20.
        /// </summary>
        [Theory]
        [InlineData(2023, 3, 21, 1402, 1, 1)]
        [InlineData(2024, 3, 20, 1403, 1, 1)]
        [InlineData(2025, 3, 20, 1403, 12, 30)]
        [InlineData(2026, 12, 15, 1405, 9, 24)]
        public void ConvertsBetweenCalendarsBothWays(int gy, int gm, int gd, int py, int pm, int pd)
        {
            PersianDate p = PersianDate.FromGregorianDate(new DateTime(gy, gm, gd));
            Assert.Equal(new[] { py, pm, pd }, new[] { p.Year, p.Month, p.Day });
            Assert.Equal(new DateTime(gy, gm, gd), new PersianDate(py, pm, pd).ToGregorianDate());
            // The explicit cast must agree with ToGregorianDate.
            Assert.Equal(new DateTime(gy, gm, gd), (DateTime)new PersianDate(py, pm, pd));
        }

        [Fact]
        public void LeapYearsFollowThe33YearCycle()
        {
            Assert.True(PersianDate.IsLeapYear(1403));
            Assert.False(PersianDate.IsLeapYear(1402));
            Assert.True(new PersianDate(1399, 1, 1).IsLeapYear());
        }

        [Fact]
        public void DayArithmeticCrossesYearEnds()
        {
            // 1402 is not a leap year, so Esfand 29 is its last day, and adding one day gives the
            // first day of 1403.
            Assert.Equal("1403/01/01", (new PersianDate(1402, 12, 29) + 1).ToString());
            Assert.Equal("1402/12/29", (new PersianDate(1403, 1, 1) - 1).ToString());
            PersianDate d = new PersianDate(1403, 6, 31);
            // Month 6 has 31 days, so incrementing day 31 moves to the first day of month 7.
            d++;
            Assert.Equal("1403/07/01", d.ToString());
        }

        [Fact]
        public void SubtractingDatesGivesYearsMonthsDaysEitherWay()
        {
            // The earlier date minus the later one still gives a positive one-year span.
            DateDuration span = new PersianDate(1402, 1, 1) - new PersianDate(1403, 1, 1);
            Assert.Equal(new[] { 1, 0, 0 }, new[] { span.Year, span.Month, span.Day });
            Assert.Equal("1403/03/10", new PersianDate(1403, 1, 1).Add(new DateDuration(0, 2, 10)).ToString());
        }

        [Fact]
        public void ComparesByDateValue()
        {
            // The integer constructor reads yyyymmdd, so both values describe the same date.
            PersianDate a = new PersianDate(1403, 2, 10), b = new PersianDate(14030210);
            Assert.True(a == b && a.Equals(b) && a <= b && a >= b);
            // Comparisons take a yyyymmdd integer directly on the right-hand side.
            Assert.True(a < new PersianDate(1403, 2, 11) && a > 14030209 && a != 14030211);
            Assert.Equal(-1, a.CompareTo(new PersianDate(1404, 1, 1)));
            // Comparing with null and Equals(null) must not throw, and equal dates must give equal
            // hash codes.
            Assert.True(a != null && !a.Equals(null) && a.GetHashCode() == b.GetHashCode());
        }

        [Fact]
        public void ParsesAndFormatsWithPaddedParts()
        {
            // Unpadded parts and a trailing time after '-' are accepted, and only the date is
            // kept.
            PersianDate p = PersianDate.Parse("1403/1/5-13:15:16", '/');
            Assert.Equal(14030105, p.ToInt32());
            Assert.Equal("1403/01/05", p.ToString());
            // The short form drops the century from the year.
            Assert.Equal("03/01/05", p.ToShortString());
            Assert.Equal("1403/01/05", PersianDate.Parse("1403-01-05", '-').ToString());
        }

        [Fact]
        public void RejectsInvalidDates()
        {
            Assert.Throws<InvalidPersianDateException>(() => new PersianDate(1403, 13, 1));
            // Months 7 to 12 allow at most 30 days.
            Assert.Throws<InvalidPersianDateException>(() => new PersianDate(1403, 7, 31));
            // 1402 is not a leap year, so its Esfand has no day 30.
            Assert.Throws<InvalidPersianDateException>(() => new PersianDate(1402, 12, 30));
            Assert.Throws<InvalidPersianDateException>(() => new PersianDate(979, 12, 1));
            // Unreadable text throws ParsingException, not InvalidPersianDateException.
            Assert.Throws<ParsingException>(() => PersianDate.Parse("1403/xx/01", '/'));
        }
    }

    public class TimeDurationTests
    {
        [Fact]
        public void AddsAndSubtractsCarryingSecondsAndMinutes()
        {
            TimeDuration a = TimeDuration.Parse("01:50:30"), b = TimeDuration.Parse("00:20:45");
            // 30 + 45 seconds carries one minute (15 left), 50 + 20 + 1 minutes carries one hour
            // (11 left), giving 2 hours.
            Assert.Equal("02:11:15", (a + b).ToString());
            // The smaller minus the larger gives the positive difference: 01:50:30 − 00:20:45 =
            // 01:29:45.
            Assert.Equal("01:29:45", (b - a).ToString());
            Assert.True(a > b && b <= a && a != b);
        }

        [Fact]
        public void IntValueIsHhmmss()
        {
            TimeDuration t = new TimeDuration { IntValue = 93005 };
            Assert.Equal("09:30:05", t.ToString());
            Assert.Equal(93005, t.ToInteger());
            // A three-digit hour, 120, is kept in the integer rather than cut to two digits.
            Assert.Equal(1203005, new TimeDuration { IntValue = 1203005 }.ToInteger());
        }
    }

    public class DabirkhanehaTests
    {
        [Fact]
        public void NewDatabaseNameSwapsOnlyTheYearPart()
        {
            // Both arguments are trimmed, and only the trailing year changes, so "Dabir_Main"
            // stays as it is.
            Assert.Equal("Dabir_Main_1404", Dabirkhaneha.GetNewDatabaseName(" Dabir_Main_1403 ", " 1404"));
        }
    }
}
