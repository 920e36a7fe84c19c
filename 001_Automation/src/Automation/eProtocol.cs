/*
 * Lists two mail protocols: POP3 is 0 and IMAP is 1.
 */
namespace Automation
{
    public enum eProtocol
    {
        POP3,

        IMAP
    }
}
