/*
 * Lists three connection modes, numbered 0 to 2 in order.
 */
namespace Automation
{
    public enum eInteractionType
    {
        Plain,

        SSLPort,

        StartTLS
    }
}
