/// <summary>
/// The kinds of device that EnvironmentEx.PlatformName tells apart.
/// </summary>
public enum Platform
{
    WM5,
    PocketPC,
    SmartPhone,
    Unknown
}
