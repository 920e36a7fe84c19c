/*
 * Holds a Persian calendar date as a year, a month and a day, together with the Gregorian DateTime
 * that the constructors and conversions fill through DateConvertor. The constructors check the
 * three parts first and convert them afterwards. Arithmetic works on the Gregorian value and
 * converts the result back into a new instance, so no operator changes an existing date. Equality,
 * ordering, hashing and the comparer interfaces all reduce a date to its integer from ToInt32 and
 * compare those integers through DateTimeAssistant.CompareDates. Display names come from two
 * string arrays built for each instance, and Dispose clears them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Pririnex.Utility.DateTimeSuit;

  namespace Automation.DateTimeSuit
{
    public sealed class PersianDate 
             : IDisposable
           ,   IComparable
           ,   ICloneable
           ,   IComparer
           ,   IEquatable<PersianDate>
           ,   IComparer<PersianDate>
           ,   IComparable<PersianDate>




    {

        #region Fields (5)

        /// <summary>
        /// These bounds match the integer limits 9800101 and 16301230 in DateIsValid, so a date
        /// outside this inclusive range fails validation in both constructors.
        /// </summary>
        public static readonly PersianDate MinValue = new PersianDate(980, 1, 1);
        public static readonly PersianDate MaxValue = new PersianDate(1630, 12, 30);

        
        /// <summary>
        /// Kept alongside year, month and day. Arithmetic, DayOfWeek, DayName and the explicit
        /// DateTime cast read this field, while comparisons and string output read the three
        /// Persian parts.
        /// </summary>
        private DateTime gregorianDate;

       
        private string[] jalaliDayNames;

       
        private string[] jalaliMonthNames;

       
        private int day;
       
        private int month;
       
        private int year;

        #endregion Fields

        #region Properties (7)
        public static PersianDate Now
        {
            // Only the year, month and day of the current Latin date reach the converter in
            // FromGregorianDate, so the time of day is dropped.
            get { return FromGregorianDate(DateTimeUtil.GetCurrentDateLatin()); }
        }

        /// <summary>
        /// Setting this does not touch year, month or day. Afterwards arithmetic and DayName follow
        /// the new value, while comparisons and ToString still follow the old parts.
        /// </summary>
        internal DateTime GregorianDate
        {
            get { return gregorianDate; }
            set { gregorianDate = value; }
        }
        public int Day
        {
            get { return day; }
        }

        public int Month
        {
            get { return month; }
        }

        public int Year
        {
            get { return year; }
        }
        
        public string MonthName
        {
            // Element 0 of the month array is empty, so months 1 to 12 index their names directly.
            get { return jalaliMonthNames[month]; }
        }

        public string DayName
        {
            // Indexed by (int)DayOfWeek of the Gregorian date, so element 0 belongs to Sunday and
            // element 6 to Saturday.
            get { return jalaliDayNames[(int)gregorianDate.DayOfWeek]; }
        }


        public DayOfWeek DayOfWeek
        {
            get { return gregorianDate.DayOfWeek; }
        }
        #endregion Properties
        #region Public Constructors (2)

        /// <summary>
        /// The parts are stored before validation because DateIsValid reads the fields. The
        /// Gregorian conversion runs only after the parts pass, so an invalid date throws
        /// InvalidPersianDateException and never reaches DateConvertor.
        /// </summary>
        public PersianDate(int year, int month, int day)
        {
            this.year = year;
            this.month = month;
            this.day = day;

            if (!DateIsValid())
                throw new InvalidPersianDateException("Invalid persian date.");

            gregorianDate = DateConvertor.JalaliToGregorian(year, month, day);

            // Each instance builds its own name arrays, which only DayName, MonthName and
            // ToLongString read.
            jalaliDayNames = new string[] { "یکشنبه","دوشنبه"
                       ,"سه شنبه","چهارشنبه","پنجشنبه","جمعه"
                       ,"شنبه" };

            jalaliMonthNames = new string[]{"","فروردین","اردیبهشت","خرداد"
                       ,"تیر","مرداد","شهریور","مهر","آبان","آذر"
                       ,"دی","بهمن","اسفند"};
        }

        /// <summary>
        /// Any failure while splitting the integer, including a result array that is too short,
        /// becomes a ConvertException. A date that splits well but is invalid still throws
        /// InvalidPersianDateException, because validation sits outside the try.
        /// </summary>
        public PersianDate(int date)
        {
            int[] d;
            try
            {
                // 13981026
                d = DateTimeAssistant.GetDateParts(date);
                year = d[0];
                month = d[1];
                day = d[2];
            }
            catch
            {
                throw new ConvertException("Conversion Error.Input integer is invalid.");
            }


            if (!DateIsValid())
                throw new InvalidPersianDateException("Invalid persian date.");


            gregorianDate = DateConvertor.JalaliToGregorian(year, month, day);

            jalaliDayNames = new string[] { "یکشنبه","دوشنبه"
                       ,"سه شنبه","چهارشنبه","پنجشنبه","جمعه"
                       ,"شنبه" };

            jalaliMonthNames = new string[]{"","فروردین","اردیبهشت","خرداد"
                       ,"تیر","مرداد","شهریور","مهر","آبان","آذر"
                       ,"دی","بهمن","اسفند"};
        }
        #endregion Public Constructors

        #region Public Methods (15)



        /// <summary>
        /// Two nulls are equal, and a null on only one side gives false.
        /// </summary>
        public static bool operator ==(PersianDate left, PersianDate right)
        {
            // Checking references first means ToInt32 is never called on a null operand.
            if (ReferenceEquals(left, right))
                return true;
            if (ReferenceEquals(left, null) || ReferenceEquals(right, null))
                return false;
            return DateTimeAssistant.CompareDates(left.ToInt32(), right.ToInt32()) == 0;
        }

        /// <summary>
        /// Unlike the overload taking two dates, this has no null check, so a null date throws when
        /// ToInt32 is called; the same holds for every mixed and ordering operator.
        /// </summary>
        public static bool operator ==(PersianDate left, int date)
        {
            return DateTimeAssistant.CompareDates(left.ToInt32(), date) == 0;
        }

        public static bool operator ==(int date, PersianDate right)
        {
            return DateTimeAssistant.CompareDates(right.ToInt32(), date) == 0;
        }

        public static bool operator !=(PersianDate left, PersianDate right)
        {
            // Delegating to == carries over its null handling.
            return !(left == right);
        }

        public static bool operator !=(PersianDate left, int right)
        {
            return DateTimeAssistant.CompareDates(left.ToInt32(), right) != 0;
        }

        public static bool operator !=(int left, PersianDate right)
        {
            return DateTimeAssistant.CompareDates(left, right.ToInt32()) != 0;
        }

        public static bool operator >(PersianDate left, PersianDate right)
        {
            // Each ordering operator tests the CompareDates result against exactly 1 or -1.
            return DateTimeAssistant.CompareDates(left.ToInt32(), right.ToInt32()) == 1;
        }

        public static bool operator >(PersianDate left, int right)
        {
            return DateTimeAssistant.CompareDates(left.ToInt32(), right) == 1;
        }

        public static bool operator >(int left, PersianDate right)
        {
            return DateTimeAssistant.CompareDates(left, right.ToInt32()) == 1;
        }

        public static bool operator <(PersianDate left, PersianDate right)
        {
            return DateTimeAssistant.CompareDates(left.ToInt32(), right.ToInt32()) == -1;
        }

        public static bool operator <(PersianDate left, int right)
        {
            return DateTimeAssistant.CompareDates(left.ToInt32(), right) == -1;
        }

        public static bool operator <(int left, PersianDate right)
        {
            return DateTimeAssistant.CompareDates(left, right.ToInt32()) == -1;
        }

        public static bool operator <=(PersianDate left, PersianDate right)
        {
            var res = DateTimeAssistant.CompareDates(left.ToInt32(), right.ToInt32());
            // Written as two equality tests on the CompareDates result, so it uses the same 1, -1
            // and 0 convention as the other operators.
            return res == 0 || res == -1;
        }

        public static bool operator <=(PersianDate left, int right)
        {
            var res = DateTimeAssistant.CompareDates(left.ToInt32(), right);
            return res == 0 || res == -1;
        }

        public static bool operator <=(int left, PersianDate right)
        {
            var res = DateTimeAssistant.CompareDates(left, right.ToInt32());
            return res == 0 || res == -1;
        }

        public static bool operator >=(PersianDate left, PersianDate right)
        {
            var res = DateTimeAssistant.CompareDates(left.ToInt32(), right.ToInt32());
            return res == 0 || res == 1;
        }

        public static bool operator >=(PersianDate left, int right)
        {
            var res = DateTimeAssistant.CompareDates(left.ToInt32(), right);
            return res == 0 || res == 1;
        }

        public static bool operator >=(int left, PersianDate right)
        {
            var res = DateTimeAssistant.CompareDates(left, right.ToInt32());
            return res == 0 || res == 1;
        }

        public static DateDuration operator -(PersianDate left, PersianDate right)
        {
            // The day count between the two Gregorian dates is taken as an absolute value, so a -
            // b and b - a give the same duration. For example, 1399/01/01 and 1399/01/11 are 10
            // days apart in either order.
            return DateTimeAssistant.ComputeDateSubtractDuration(Math.Abs((left.GregorianDate - right.GregorianDate).Days));
        }

        public static PersianDate operator -(PersianDate left, int days)
        {
            // A negative days value moves the date forward. The result is a new instance built
            // from the shifted Gregorian year, month and day.
            var timespan = new TimeSpan(days, 0, 0, 0);
            var result = left.GregorianDate - timespan;
            return DateConvertor.GregorianToJalali(result.Year, result.Month, result.Day);
        }

        public static PersianDate operator +(int days, PersianDate right)
        {
            var timespan = new TimeSpan(days, 0, 0, 0);
            var result = right.GregorianDate + timespan;
            return DateConvertor.GregorianToJalali(result.Year, result.Month, result.Day);
        }

        public static PersianDate operator +(PersianDate left, int days)
        {
            var timespan = new TimeSpan(days, 0, 0, 0);
            var result = left.GregorianDate + timespan;
            return DateConvertor.GregorianToJalali(result.Year, result.Month, result.Day);
        }

        /// <summary>
        /// Returns a new instance one day later. With x++ the variable is rebound to it, and the
        /// original object is unchanged.
        /// </summary>
        public static PersianDate operator ++(PersianDate lhs)
        {
            var timespan = new TimeSpan(1, 0, 0, 0);
            var result = lhs.GregorianDate + timespan;
            return DateConvertor.GregorianToJalali(result.Year, result.Month, result.Day);
        }

        public static PersianDate operator --(PersianDate lhs)
        {
            var timespan = new TimeSpan(1, 0, 0, 0);
            var result = lhs.GregorianDate - timespan;
            return DateConvertor.GregorianToJalali(result.Year, result.Month, result.Day);
        }

        /// <summary>
        /// Returns the converted Gregorian date, the same value as ToGregorianDate.
        /// </summary>
        public static explicit operator DateTime(PersianDate operand)
        {
            return operand.gregorianDate;
        }

        public static explicit operator int(PersianDate operand)
        {
            return operand.ToInt32();
        }

        public bool IsLeapYear()
        {
            // The year's position in a 33-year cycle decides leap status, giving eight leap years
            // per cycle. For example, 1399 % 33 is 13, so 1399 is a leap year, while 1400 % 33 is
            // 14, so 1400 is not.
            switch (year % 33)
            {
                case 1:
                case 5:
                case 9:
                case 13:
                case 17:
                case 22:
                case 26:
                case 30:
                    return true;

                default:
                    return false;
            }
        }

        /// <summary>
        /// Applies the same 33-year rule to a bare year, without building a date.
        /// </summary>
        public static bool IsLeapYear(int year)
        {
            switch (year % 33)
            {
                case 1:
                case 5:
                case 9:
                case 13:
                case 17:
                case 22:
                case 26:
                case 30:
                    return true;

                default:
                    return false;
            }
        }

        public PersianDate AddDays(int days)
        {
            // Delegates to operator +, so negative days move the date backwards.
            return this + days;
        }

        public PersianDate AddMonths(int months)
        {
            // Months are added on the Gregorian calendar with DateTime.AddMonths. The step
            // therefore follows Gregorian month lengths and day clamping, not Persian months.
            DateTime result = gregorianDate.AddMonths(months);
            return FromGregorianDate(result);
        }

        public PersianDate AddYears(int years)
        {
            // Also Gregorian, so a February 29 source lands on February 28 when the target year is
            // not a Gregorian leap year.
            DateTime result = gregorianDate.AddYears(years);
            return FromGregorianDate(result);
        }

        public PersianDate Add(DateDuration duration)
        {
            // Years, then months, then days are applied in that order. Adding the days first could
            // change which month the month step clamps in.
            var newDate = this.gregorianDate.AddYears(duration.Year);
            newDate = newDate.AddMonths(duration.Month);
            newDate = newDate.AddDays(duration.Day);

            return PersianDate.FromGregorianDate(newDate);
        }


        /// <summary>
        /// Returns the Gregorian DateTime object equivalent to PersianDate object.
        /// </summary>
        /// <returns>Gregorian DateTime object.</returns>
        public DateTime ToGregorianDate()
        {
            return gregorianDate;
        }

        /// <summary>
        /// Returns the integer equivalent of PersianDate object.
        /// </summary>
        /// <returns>
        /// integer equivalent.
        /// </returns>
        public int ToInt32()
        {
            try
            {
                // The result depends on NormalizeDateTimePart. When it writes each part with two
                // digits, 1398/10/26 becomes 13981026 and MinValue, 980/1/1, becomes 9800101.
                return int.Parse(year.ToString()
                    + DateTimeAssistant.NormalizeDateTimePart(month)
                    + DateTimeAssistant.NormalizeDateTimePart(day));
            }
            catch
            {
                // Any parse failure is rethrown as a plain Exception that carries only this
                // message.
                throw new Exception("Conversion Error.Input PersianDate is invalid.");
            }
        }

        /// <summary>
        /// Based on the same yyyymmdd value that Equals compares, so equal dates hash alike.
        /// </summary>
        public override int GetHashCode()
        {
            return ToInt32();
        }

        /// <summary>
        /// Comparison method for different objects.
        /// </summary>
        /// <param name="obj">
        /// The object to compare with.The type of the object must be PersianDate.
        /// </param>
        /// <returns>True or False.</returns>
        public override bool Equals(object obj)
        {
            // A null or non-PersianDate argument gives false.
            if (!(obj is PersianDate))
                return false;

            // Reuses the null-safe == once the type test has passed.
            return this == (PersianDate)obj;
        }

        /// <summary>
        /// Converts a system Gregorian date representation(eg.DateTime object or String) to a Persian date.
        /// </summary>
        /// <param name="gregorianDate">Gregorian date representation.</param>
        /// <returns>PersinDate object.</returns>
        public static PersianDate FromGregorianDate(DateTime gregorianDate)
        {
            try
            {
                // Only the date part of the DateTime is used, and any converter failure becomes a
                // ConvertException.
                return DateConvertor.GregorianToJalali(gregorianDate.Year, gregorianDate.Month,
                                                       gregorianDate.Day);
            }
            catch
            {
                throw new ConvertException("Conversion error.Can not creat the new PersianDate object.");
            }
        }

        public static PersianDate FromGregorianDate(int year, int month, int day)
        {
            try
            {
                return DateConvertor.GregorianToJalali(year, month, day);
            }
            catch
            {
                throw new ConvertException("Conversion error.Can not creat the new PersianDate object.");
            }
        }

        public static PersianDate FromGregorianDate(int date)
        {
            try
            {
                // The parts split from the integer are treated as Gregorian here, unlike in the
                // constructor that takes an integer, where they are Persian.
                int[] part = DateTimeAssistant.GetDateParts(date);
                return DateConvertor.GregorianToJalali(part[0], part[1], part[2]);
            }
            catch
            {
                throw new ConvertException("Conversion error.Input integer is invalid.");
            }
        }


        /// <summary>
        /// The method parses the string
        /// </summary>
        /// <param name="dateString">
        /// Date to be parsed.
        /// format mist be like this:
        /// 1390/10/26
        /// 1390/10/26-13:15:16 with time
        /// based on setting of the system.
        /// </param>
        /// <param name="seperatorChar">
        /// Date details seperator.
        /// eg.'/','-','.',...
        ///</param>
        /// <returns>Persian date.</returns>
        public static PersianDate Parse(string dateString, char seperatorChar)
        {
            try
            {
                // The string becomes an integer that goes to the integer constructor, so any
                // failure there, including an invalid date, surfaces as a ParsingException.
                return new PersianDate(DateTimeAssistant.ConvertDateToInt(dateString, seperatorChar));
            }
            catch
            {
                throw new ParsingException("Parsing Error.Inpute string is invalid.");
            }
        }


        /// <summary>
        /// Equivalent of ToString() in standard date format.
        /// </summary>
        /// <returns>1386/08/18</returns>
        public override string ToString()
        {

            // The year is written without padding, so MinValue prints with three year digits.
            return year.ToString()
                 + "/"
                 + DateTimeAssistant.NormalizeDateTimePart(month)
                 + "/"
                 + DateTimeAssistant.NormalizeDateTimePart(day);
        }

        /// <returns>86/08/18</returns>
        public string ToShortString()
        {
            // Takes the third and fourth characters of the year text, so 1386 gives 86.
            return year.ToString().Substring(2, 2)
                 + "/"
                 + DateTimeAssistant.NormalizeDateTimePart(month)
                 + "/"
                 + DateTimeAssistant.NormalizeDateTimePart(day);
        }

        public string ToLongString()
        {
            // The day number is not normalized, so day 8 prints as 8 rather than 08.
            return DayName + " " + day.ToString() + " " + MonthName + " ماه " + year.ToString();
        }

        #endregion Public Methods
        #region Private Methods (1)

        /// <summary>
        /// Checks the basic ranges first. Months 7 to 12 allow at most 30 days. Day 30 of month 12
        /// is accepted only in leap years.
        /// </summary>
        private bool DateIsValid()
        {
            //validate month and day 
            if (month <= 0 || month > 12 || year <= 0
                || day <= 0 || day > 31)
                return false;

            if (month > 6 && day > 30)
                return false;

            if (month == 12 && day == 30 && !IsLeapYear())
                return false;

            // This check reads only the three parts, through ToInt32, which is why it works before
            // gregorianDate is set. Both limits are inclusive, since an equal value compares as 0
            // and only a result of -1 or 1 fails.
            if( this < 9800101 || this > 16301230 )
                 return false;
            
            return true;
        }

        #endregion Private Methods
        #region IDisposable Members

        public void Dispose()
        {
            // After Dispose, DayName, MonthName and ToLongString can no longer be used on this
            // instance. The date parts and the Gregorian value stay usable.
            jalaliDayNames = null;
            jalaliMonthNames = null;
        }

        #endregion
        #region IComparable Members

        public int CompareTo(object obj)
        {
            // A null argument also fails the type test, so CompareTo(null) throws
            // ArgumentException.
            if (!(obj is PersianDate))
                throw new ArgumentException("Comparing value is not of type PersianDate.");

            return DateTimeAssistant.CompareDates(ToInt32(), ((PersianDate)obj).ToInt32());

        }

        #endregion
        #region ICloneable Members

        public object Clone()
        {
            // Goes through the public constructor, so the clone is validated and converted again
            // instead of copying fields.
            return new PersianDate(year, month, day);
        }

        #endregion
        #region IComparer Members

        public int Compare(object x, object y)
        {
            // Null arguments throw ApplicationException before the type checks, which throw
            // ArgumentException.
            if (x == null || y == null)
                throw new ApplicationException("Invalid PersianDate object.");

            if (!(x is PersianDate))
                throw new ArgumentException("x value is not of type PersianDate.");

            if (!(y is PersianDate))
                throw new ArgumentException("y value is not of type PersianDate.");

            PersianDate px = (PersianDate)x;
            PersianDate py = (PersianDate)y;

            return DateTimeAssistant.CompareDates(px.ToInt32(), py.ToInt32());
        }

        #endregion
        #region IEquatable<PersianDate> Members

        /// <summary>
        /// Delegates to ==, so Equals(null) returns false.
        /// </summary>
        public bool Equals(PersianDate other)
        {
            return this == other;
        }

        #endregion

        #region IComparable<PersianDate> Members

        int IComparable<PersianDate>.CompareTo(PersianDate other)
        {
            // This explicit implementation is reached only through an IComparable<PersianDate>
            // reference, and a null other throws when ToInt32 is called.
            return DateTimeAssistant.CompareDates(ToInt32(), other.ToInt32());
        }

        #endregion

        #region IComparer<PersianDate> Members

        public int Compare(PersianDate x, PersianDate y)
        {
            // Neither argument is checked for null, so a null date throws when ToInt32 is called.
            return DateTimeAssistant.CompareDates(x.ToInt32(), y.ToInt32());
        }

        #endregion
    }
}
