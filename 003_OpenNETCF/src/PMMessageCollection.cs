using System;
using System.Collections;
using System.Xml.Serialization;

public class PMMessageCollection
{
	private ArrayList m_Messages = new ArrayList();
	/// <summary>
	/// Defaults to the construction time, in UTC.
	/// </summary>
	private DateTime m_lastSync = DateTime.Now.ToUniversalTime();

	public DateTime LastSync
	{
		get
		{
			return m_lastSync;
		}
		set
		{
			m_lastSync = value;
		}
	}
	
	[XmlArray("Messages")]
	[XmlArrayItem("Message", typeof(PMMessage))]
	public ArrayList Messages
	{
		get
		{
			return m_Messages;
		}
		set
		{
			m_Messages = value;
		}
	}

	/// <summary>
	/// Returns messages keyed and sorted by MessageID. A duplicate ID throws ArgumentException, and
	/// a null ID throws.
	/// </summary>
	public SortedList getMessagesHash()
	{
		SortedList _hash = new SortedList();
		for (int i=0; i<m_Messages.Count; i++)
		{
			_hash.Add(((PMMessage)m_Messages[i]).MessageID, m_Messages[i]);
		}
		return _hash;
	}
}
