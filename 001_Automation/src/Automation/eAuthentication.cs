/*
 * Lists authentication modes, numbered from 0 for None.
 */
namespace Automation
{
    public enum eAuthentication
    {
        None,

        Auto,

        Plain,

        CramMD5,

        DigestMD5,

        Login
    }
}
