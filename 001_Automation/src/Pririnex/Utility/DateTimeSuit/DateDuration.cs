namespace Pririnex.Utility.DateTimeSuit
{
    /// <summary>
    /// A span between two dates in years, months and days.
    /// </summary>
    public struct DateDuration
    {
        public DateDuration(int year, int month, int day)
        {
            Year = year;
            Month = month;
            Day = day;
        }

        public int Year { get; set; }
        public int Month { get; set; }
        public int Day { get; set; }
    }
}
