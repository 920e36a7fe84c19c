/*
 * Lists the twelve month names, numbered 1 through 12 in order.
 */
using Pririnex.Utility;

namespace Pririnex.Utility.DateTimeSuit
{
    public enum eMonth
    {
        فروردین = 1, اردیبهشت, خرداد, تیر, مرداد, شهریور,
        مهر, آبان, آذر, دی, بهمن, اسفند
    }
}
