using System;
using System.Collections;
using System.Xml.Serialization;

/// <summary>
/// One received message, stored by XmlSerializer. ThumbIcon and DateAsString are derived and not
/// saved.
/// </summary>
public class PMMessage
{
	private string m_recvDate;
	private string m_MessageID;
	private	bool m_Read;
	private string m_From;
	private string m_FromName;
	private string m_Subject;
	private string m_Message;
	private string m_ExpireTime;
	private ArrayList m_PictureIDs = new ArrayList();
	private ArrayList m_VideoIDs = new ArrayList();

	public PMMessage()
	{
	}

	public string MessageID
	{
		get
		{
			return m_MessageID;
		}
		set
		{
			m_MessageID = value;
		}
	}

	public bool Read
	{
		get
		{
			return m_Read;
		}
		set
		{
			m_Read = value;
		}
	}

	public string From
	{
		get
		{
			return m_From;
		}
		set
		{
			m_From = value;
		}
	}
	public string FromName
	{
		get
		{
			return m_FromName;
		}
		set
		{
			m_FromName = value;
		}
	}

	public string Subject
	{
		get
		{
			return m_Subject;
		}
		set
		{
			m_Subject = value;
		}
	}

	public string Message
	{
		get
		{
			return m_Message;
		}
		set
		{
			m_Message = value;
		}
	}


	public string ExpireTime
	{
		get
		{
			return m_ExpireTime;
		}
		set
		{
			m_ExpireTime = value;
		}
	}

	public string RecvDate
	{
		get
		{
			return m_recvDate;
		}
		set
		{
			m_recvDate = value;
		}
	}
	[XmlIgnore()]
	public string ThumbIcon
	{
		// The first picture ID wins over any video, so "42" gives "42_pic". Only the first entry
		// of each list is checked, and an empty string is returned when neither exists.
		get
		{
			if (m_PictureIDs.Count > 0)
			{
				string tmp = (string)m_PictureIDs[0];
				if (!string.IsNullOrEmpty(tmp))
				{
					return tmp + "_pic";
				}
			}
			if (m_VideoIDs.Count > 0)
			{
				string tmp = (string)m_VideoIDs[0];
				if (!string.IsNullOrEmpty(tmp))
				{
					return tmp + "_vid";
				}
			}
			return string.Empty;
		}
	}

	[XmlIgnore()]
	public string DateAsString
	{
		get
		{
			// A missing or unparseable date shows today's date, in the current culture's short
			// format.
			if (!string.IsNullOrEmpty(m_recvDate))
			{
				DateTime dt = DateTime.Now;
				try
				{
					dt = DateTime.Parse(this.m_recvDate);
				}
				catch
				{
				}
				return dt.ToShortDateString();
			}
			return DateTime.Now.ToShortDateString();
		}

	}

	/// <summary>
	/// Entries are serialized as string PictureID elements, and ThumbIcon casts them to string.
	/// </summary>
	[XmlArray("PictureIDs")]
	[XmlArrayItem("PictureID", typeof(string))]
	public ArrayList PictureIDs
	{
		get
		{
			return m_PictureIDs;
		}
		set
		{
			m_PictureIDs = value;
		}
	}

	[XmlArray("VideoIDs")]
	[XmlArrayItem("VideoID", typeof(string))]
	public ArrayList VideoIDs
	{
		get
		{
			return m_VideoIDs;
		}
		set
		{
			m_VideoIDs = value;
		}
	}
}
