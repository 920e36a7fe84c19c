namespace Automation
{
    /// <summary>
    /// Attachment content kinds, numbered 0 to 6 in declaration order.
    /// </summary>
    public enum eContentType
    {
        jpeg,

        tiff,

        gif,

        png,

        msword,

        pdf,

        text
    }
}
