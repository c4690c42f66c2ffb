/// <summary>
/// The addresses and patterns of one message folder of the picture-mail service, as ElleVia reads
/// them: URLs are composite-format templates ({0} an id, {1} a size limit), patterns are regular
/// expressions whose group 1 is the value.
/// </summary>
public interface IMessageConfig
{
	string BaseURL{get;}
		string MessageList{get;}
		string MessageDetails{get;}
			string MessagePicThumbnail{get;}
			string MessagePicOrg{get;}
			string MessageVidThumbnail{get;}
			string MessageVidOrg{get;}
		string MessageDelete{get;}
		string MessageSave{get;}
	string MessageListMsgIDReg{get;}
	string MessageNextLink{get;}
		string MsgSubReg{get;}
		string MsgFromReg{get;}
			string MsgMemoReg{get;}
			string MsgRecvReg{get;}
			string MsgPixReg{get;}
			string MsgVidReg{get;}
}
