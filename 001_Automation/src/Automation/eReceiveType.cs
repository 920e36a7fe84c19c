namespace Automation
{
    /// <summary>
    /// How a letter was received: original, copy or referral, numbered 0 to 2.
    /// </summary>
    public enum eReceiveType
    {
        Origin,

        Copy,

        Refer
    }
}
