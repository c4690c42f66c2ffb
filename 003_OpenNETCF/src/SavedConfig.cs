/// <summary>
/// The saved folder, the "/Personal Folder" that InboxConfig.MessageSave moves a message to, in
/// the form of InboxConfig.
/// </summary>
public class SavedConfig : IMessageConfig
{
	/// <summary>
	/// Every URL below is written out in full rather than built from this root, so a change of host
	/// has to be made in each field.
	/// </summary>
	private string m_BaseURL = "http://pictures.sprintpcs.com";	
		/// <summary>
		/// The list page of the folder; "/Personal Folder" goes in the query with its space written
		/// as %20. Ids are pulled from it with MessageListMsgIDReg and later pages are found with
		/// MessageNextLink.
		/// </summary>
		private string m_MessageList = "http://pictures.sprintpcs.com/messagestore/messages.do?folderFullName=/Personal%20Folder";
		/// <summary>
		/// {0} takes an id captured by MessageListMsgIDReg. The folder is named twice, as
		/// folderType=PERSONAL and as folderFullName with the slash written as %2F.
		/// </summary>
		private string m_MessageDetails = "http://pictures.sprintpcs.com/view_mail/view_mail.do?folderType=PERSONAL&messageCount=8&folderFullName=%2FPersonal%20Folder&play=forward&externalMessageId={0}&page=1&slideCount=3&sMode=slide&listPage=1";
			/// <summary>
			/// {0} takes the path captured by MsgPixReg and {1} the size limit; for example,
			/// "a.jpg" and 120 give
			/// .../Personal%20Folder/a.jpg?&amp;&amp;&amp;outquality=90&amp;ext=.jpg&amp;limitsize=120.
			/// </summary>
			private string m_MessagePicThumbnail = "http://pictures.sprintpcs.com/mmps/Personal%20Folder/{0}?&&&outquality=90&ext=.jpg&limitsize={1}";
			/// <summary>
			/// Only {0} appears here, because the limit is fixed in the text, so a size passed to
			/// String.Format is ignored.
			/// </summary>
			private string m_MessagePicOrg = "http://pictures.sprintpcs.com/mmps/Personal%20Folder/{0}?limitsize=3300&&outquality=90&ext=.jpg";
			/// <summary>
			/// {0} is the path captured by MsgVidReg and {1} the size limit, as for pictures.
			/// </summary>
			private string m_MessageVidThumbnail = "http://pictures.sprintpcs.com/mmps/Personal%20Folder/{0}?&&iconifyVideo=true&outquality=90&wm=1&&limitsize={1}";
			private string m_MessageVidOrg = "http://pictures.sprintpcs.com/mmps/Personal%20Folder/{0}?&mimeType=3g2&iconifyVideo=false&outquality=90&mimetype=video&wm=1&ext=.3gp&fitfordownload=true";		
		/// <summary>
		/// Source and target folder are the same here, so saving leaves the message where it is.
		/// </summary>
		private string m_MessageSave = "http://pictures.sprintpcs.com/messagestore/savedSaveMessage.do?folderFullName=/Personal%20Folder&externalMessageId={0}&targetFolderFullName=/Personal%20Folder";
		private string m_MessageDelete = "http://pictures.sprintpcs.com/messagestore/savedDeleteMessage.do?folderFullName=/Personal%20Folder&externalMessageId={0}&flagName=DELETED";

	/// <summary>
	/// The lazy group stops at the first '&amp;', so an id at the end of a link with no '&amp;'
	/// after it is not matched.
	/// </summary>
	private string m_MessageListMsgIDReg = "/view_mail/?.*?externalMessageId=(.*?)&";
	private string m_MessageNextLink = "href=\"(.*?)\">Next</a>";
		private string m_MsgSubReg = "class=\"viewMailSubjecth2\">(.*?)</h2>";
		private string m_MsgFromReg = "fromAddress=\\'\\+escape\\(\\'(.*?)\\'\\)";
			private string m_MsgMemoReg = ">(.*?)</pre>";
			/// <summary>
			/// The C# string holds Rec'd\&amp;nbsp\;(.*?)\n, which matches the literal text
			/// Rec'd&amp;nbsp; and captures up to the line break.
			/// </summary>
			private string m_MsgRecvReg = "Rec'd\\&nbsp\\;(.*?)\\n";
			/// <summary>
			/// Group 1 is the media path after /mmps/Personal%20Folder/, ending before the query's '?'. The
			/// quote after IMAGE is optional.
			/// </summary>
			private string m_MsgPixReg = "slideshowMedia\\(\'IMAGE\'?.*?/mmps/Personal%20Folder/(.*?)\\?";
			private string m_MsgVidReg = "slideshowMedia\\(\'VIDEO\'?.*?/mmps/Personal%20Folder/(.*?)\\?";

	/// <summary>
	/// Nothing in the class writes the fields after they are initialised, so each property returns
	/// the same string every time.
	/// </summary>
	public string BaseURL{get{return m_BaseURL;}}
		public string MessageList{get{return m_MessageList;}}
		public string MessageDetails{get{return m_MessageDetails;}}
			public string MessagePicThumbnail{get{return m_MessagePicThumbnail;}}
			public string MessagePicOrg{get{return m_MessagePicOrg;}}
			public string MessageVidThumbnail{get{return m_MessageVidThumbnail;}}
			public string MessageVidOrg{get{return m_MessageVidOrg;}}
		public string MessageDelete{get{return m_MessageDelete;}}
		public string MessageSave{get{return m_MessageSave;}}
	public string MessageListMsgIDReg{get{return m_MessageListMsgIDReg;}}
	public string MessageNextLink{get{return m_MessageNextLink;}}
		public string MsgSubReg{get{return m_MsgSubReg;}}
		public string MsgFromReg{get{return m_MsgFromReg;}}
			public string MsgMemoReg{get{return m_MsgMemoReg;}}
			public string MsgRecvReg{get{return m_MsgRecvReg;}}
			public string MsgPixReg{get{return m_MsgPixReg;}}
			public string MsgVidReg{get{return m_MsgVidReg;}}
}
