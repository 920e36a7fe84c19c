using System.Web;

public class EnumGeneral
{
    public EnumGeneral()
    {
    }

    /// <summary>
    /// The values are stored as integers, starting at 1, so do not renumber them.
    /// </summary>
    public enum eClassification
    {
        عادی = 1,
        محرمانه = 2,
        خیلی_محرمانه = 3,
        سری = 4

    }
    /// <summary>The SendStatus of an outgoing letter: OK (5) once it went out by ECE.</summary>
    public static class eLetter_SendStatus
    {
        public const byte OK = 5;
    }

    public enum ePriority
    {
        عادی = 1,
        فوری = 2,
        خیلی_فوری = 3,
        عانی = 4
    }
}
