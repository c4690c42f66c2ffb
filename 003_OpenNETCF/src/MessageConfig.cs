/// <summary>
/// The message folders, media and sizes that ElleVia works with, and the folder configurations.
/// </summary>
public class MessageConfig
{
	public enum ConfigType
	{
		Inbox,
		Sent,
		Saved,
		OutBox
	}

	public enum MediaType
	{
		Image,
		Picture,
		Video
	}

	public enum MediaSize
	{
		Thumbnail,
		Medium,
		Original
	}

	/// <summary>
	/// OutBox names the same sent folder as Sent.
	/// </summary>
	public static IMessageConfig CreateMessageConfig(ConfigType cType)
	{
		switch (cType)
		{
			case ConfigType.Sent:
			case ConfigType.OutBox:
				return new SentConfig();
			case ConfigType.Saved:
				return new SavedConfig();
			default:
				return new InboxConfig();
		}
	}
}
