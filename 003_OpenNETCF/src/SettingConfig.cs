using System;
using System.IO;
using Microsoft.Win32;

/// <summary>
/// The program's settings, kept in the registry key PdaConstants.registryKey under
/// HKEY_LOCAL_MACHINE, beside the skin name that Skin.DefaultSkin keeps there. CheckStatus alone is
/// held in memory and never stored.
/// </summary>
public static class SettingConfig
{
    private static bool m_checkStatus = false;

    private static object Read(string name, object defaultValue)
    {
        using (RegistryKey cfg = Registry.LocalMachine.CreateSubKey(PdaConstants.registryKey))
        {
            return cfg.GetValue(name, defaultValue);
        }
    }

    private static void Write(string name, object value)
    {
        using (RegistryKey cfg = Registry.LocalMachine.CreateSubKey(PdaConstants.registryKey))
        {
            cfg.SetValue(name, value);
        }
    }

    public static string PhoneNumber
    {
        get { return Read("PhoneNumber", String.Empty).ToString(); }
        set { Write("PhoneNumber", value); }
    }

    public static string PicturePassword
    {
        get { return Read("PicturePassword", String.Empty).ToString(); }
        set { Write("PicturePassword", value); }
    }

    public static bool MinimizeOnStart
    {
        get { return Convert.ToInt32(Read("MinimizeOnStart", 0)) != 0; }
        set { Write("MinimizeOnStart", value ? 1 : 0); }
    }

    public static bool EnableIntercept
    {
        get { return Convert.ToInt32(Read("EnableIntercept", 0)) != 0; }
        set { Write("EnableIntercept", value ? 1 : 0); }
    }

    public static bool EnablePersistIntercept
    {
        get { return Convert.ToInt32(Read("EnablePersistIntercept", 0)) != 0; }
        set { Write("EnablePersistIntercept", value ? 1 : 0); }
    }

    /// <summary>
    /// 0 sends pictures as they are, 1 at 320x240, 2 at 640x480, 3 at 1024x768.
    /// </summary>
    public static int SendResolution
    {
        get { return Convert.ToInt32(Read("SendResolution", 2)); }
        set { Write("SendResolution", value); }
    }

    /// <summary>
    /// The folder that opened and saved pictures go to, ending in a separator; by default the
    /// program's cache\org folder, written with this system's separator.
    /// </summary>
    public static string SavePictureLocation
    {
        get { return Read("SavePictureLocation", (Utility.GetApplicationPath() + PdaConstants.OriginalFolder).Replace('\\', Path.DirectorySeparatorChar)).ToString(); }
        set { Write("SavePictureLocation", value); }
    }

    /// <summary>
    /// The day of the last licence check, as month/day/year.
    /// </summary>
    public static string LastUpdateCheck
    {
        get { return Read("LastUpdateCheck", String.Empty).ToString(); }
        set { Write("LastUpdateCheck", value); }
    }

    public static string UpdatePredicate
    {
        get { return Read("UpdatePredicate", String.Empty).ToString(); }
    }

    public static string UpdateError
    {
        get { return Read("UpdateError", String.Empty).ToString(); }
    }

    public static string InetCheckURL
    {
        get { return Read("InetCheckURL", PdaConstants.loginPage).ToString(); }
    }

    public static int LogLevel
    {
        get { return Convert.ToInt32(Read("LogLevel", 0)); }
    }

    /// <summary>
    /// Whether the licence was found good in this run; false at start.
    /// </summary>
    public static bool CheckStatus
    {
        get { return m_checkStatus; }
        set { m_checkStatus = value; }
    }
}
