/// <summary>
/// The licence record kept in PdaConstants.lidFile: the key that the activation server gave and
/// the device it was given for.
/// </summary>
public class Lid
{
    public string KEY = string.Empty;
    public string DEVICE_ID = string.Empty;
}
