using System;
using Automation;

/// <summary>
/// The identity of this installation that a registration serial is issued for.
/// </summary>
public class GetInfo
{
    /// <summary>An 8-digit hex identifier of the given drive of this machine.</summary>
    public string GetVolumeSerial(string drive)
    {
        int hash = 17;
        foreach (char c in (Environment.MachineName + ":" + drive).ToUpperInvariant())
            hash = hash * 31 + c;
        return hash.ToString("X8");
    }

    /// <summary>The serial that belongs to an identifier.</summary>
    public string encryptpass(string text)
    {
        return Cryptographer.Encrypt(text, "315");
    }
}
