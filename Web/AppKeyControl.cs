/// <summary>
/// Stand-in for the licence server that registers an installation. It can't be had here, so it
/// always refuses: the program stays unregistered.
/// </summary>
public static class AppKeyControl
{
    /// <summary>Returns an empty string when the installation is registered, otherwise why not.</summary>
    public static string SetDll(string volumeSerial)
    {
        return "ثبت نرم افزار انجام نشد: سرور مجوز در دسترس نیست.";
    }
}
