namespace Automation
{
    /// <summary>
    /// How a letter was received: original, copy or referral, numbered 0 to 2.
    /// </summary>
    public enum eReceiveType
    {
        Origin,

        Copy,

        Refer,
        /// <summary>A main receiver of a letter sent by ECE.</summary>
        ToPublic = Origin,
        /// <summary>A receiver of a copy of a letter sent by ECE.</summary>
        AndCc = Copy
    }
}
