/*
 * Represents a span of hours, minutes and seconds as three ints, with addition and subtraction
 * that carry seconds into minutes and minutes into hours. Comparisons go through IntValue, which
 * packs the parts into the decimal number hhmmss. ToString and Parse use the "hh:mm:ss" text form.
 */
using System;

namespace Pririnex.Utility.DateTimeSuit
{
	/// <summary>
	/// Summary description for TimeDuration.
	/// </summary>
	public struct TimeDuration
	{
		private int hours;
		private int minuts;
		private int seconds;

		#region TimeDuration Properties

		/// <summary>
		/// The setter left-pads to six digits, takes the last two as seconds and the two before
		/// them as minutes, and treats the rest as hours: 13005 becomes "013005", that is 1:30:05.
		/// </summary>
		public int IntValue { get { return ToInteger(); } set { string fIntValue = value.ToString(); while (fIntValue.Length < 6) { fIntValue = "0" + fIntValue; } hours = int.Parse(fIntValue.Substring(0, fIntValue.Length - 4)); minuts = int.Parse(fIntValue.Substring(fIntValue.Length - 4, 2)); seconds = int.Parse(fIntValue.Substring(fIntValue.Length - 2, 2)); } }

		public int Hours { get { return hours; } set { hours = value; } }

		public int Minuts { get { return minuts; } set { minuts = value; } }

		public int Seconds { get { return seconds; } set { seconds = value; } }
		#endregion

		#region TimeDuration Operators
		public static TimeDuration operator +(TimeDuration left, TimeDuration right)
		{
			TimeDuration result = new TimeDuration();
			result.Hours = left.Hours + right.Hours;
			result.Minuts = left.Minuts + right.Minuts;
			result.Seconds = left.Seconds + right.Seconds;

			//Clarify Time
			result.Minuts += result.Seconds / 60;
			// Example: 0:45:50 + 0:30:20 sums to 0:75:70, carries the seconds to give 0:76:10,
			// then carries the minutes to give 1:16:10.
			result.Seconds = result.seconds % 60;
			result.Hours += result.Minuts / 60;
			result.Minuts = result.Minuts % 60;

			return result;

		}

		public static TimeDuration operator -(TimeDuration left, TimeDuration right)
		{
			TimeDuration result = new TimeDuration();
			// Absolute difference in seconds, so a - b equals b - a and the result is never
			// negative.
			int totalSeconds = Math.Abs((left.Hours * 3600 + left.Minuts * 60 + left.Seconds) - (right.Hours * 3600 + right.Minuts * 60 + right.Seconds));
			result.Seconds = totalSeconds;

			//Clarify Time
			result.Minuts += result.Seconds / 60;
			result.Seconds = result.seconds % 60;
			result.Hours += result.Minuts / 60;
			result.Minuts = result.Minuts % 60;

			return result;
		}

		public static bool operator ==(TimeDuration left, TimeDuration right)
		{
			// Compares packed hhmmss values, which orders durations correctly only while minutes
			// and seconds are below 60: 0:00:90 packs to 90 and 0:01:00 to 100.
			if (left.IntValue == right.IntValue) return true;
			else return false;
		}

		public static bool operator !=(TimeDuration left, TimeDuration right)
		{
			if (left.IntValue != right.IntValue) return true;
			else return false;
		}

		public static bool operator >(TimeDuration left, TimeDuration right)
		{
			if (left.IntValue > right.IntValue) return true;
			else return false;
		}

		public static bool operator <(TimeDuration left, TimeDuration right)
		{
			if (left.IntValue < right.IntValue) return true;
			else return false;
		}

		public static bool operator <=(TimeDuration left, TimeDuration right)
		{
			if (left.IntValue <= right.IntValue) return true;
			else return false;
		}

		public static bool operator >=(TimeDuration left, TimeDuration right)
		{
			if (left.IntValue >= right.IntValue) return true;
			else return false;
		}
		#endregion

		#region TimeDuration Methods
		public override string ToString()
		{
			string tMin = minuts.ToString();
			if (tMin.Length == 1) tMin = "0" + tMin;
			string tSec = seconds.ToString();
			if (tSec.Length == 1) tSec = "0" + tSec;
			string tHour = hours.ToString();
			if (tHour.Length == 1) tHour = "0" + tHour;
			return tHour + ":" + tMin + ":" + tSec;
		}

		public override bool Equals(object obj)
		{
			// Compares the three fields, while == compares IntValue; the two agree for normalized
			// values.
			return base.Equals(obj);
		}

		public override int GetHashCode()
		{
			return base.GetHashCode();
		}

		public static TimeDuration Parse(string durationString)
		{
			string[] parts = durationString.Split(':');
			// Expects exactly "h:m:s"; fewer parts throw IndexOutOfRangeException and non-numeric
			// parts throw FormatException. Parsed values are not normalized.
			return new TimeDuration() { Hours = int.Parse(parts[0]), Minuts = int.Parse(parts[1]), Seconds = int.Parse(parts[2]) };
		}

		public int ToInteger()
		{
			string tMin = minuts.ToString();
			if (tMin.Length == 1) tMin = "0" + tMin;
			string tSec = seconds.ToString();
			if (tSec.Length == 1) tSec = "0" + tSec;
			// Hours are not padded, so 1:30:05 gives 13005; hours above 214748 make the packed
			// number exceed int range, and int.Parse throws OverflowException.
			return int.Parse(hours.ToString() + tMin + tSec);
		}
		#endregion
	}
}
