using System;

namespace Automation
{
    /// <summary>
    /// An internal message (table EmailBox), identified by Code; its files are Msg_AttachedFiles.
    /// </summary>
    [Serializable]
    public class Msg
    {
        public int Code { get; set; }
    }
}
