/*
 * Holds a message's recipient, subject, body, slide list and timestamp as plain properties shaped
 * for XmlSerializer. Slides is written as a Slides element with Slide items, and PhoneNumber and
 * Password are left out by XmlIgnore.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Collections.Specialized;

public class MMSMessage
{
    private string m_toAddress = String.Empty;
    private string m_subject = String.Empty;
    private string m_msg = String.Empty;
    private string m_phoneNumber = String.Empty;
    private string m_password = String.Empty;

    private ArrayList m_Slides = new ArrayList();

    /// <summary>
    /// No property exposes this, so XmlSerializer never writes it.
    /// </summary>
    private NameValueCollection m_imageCollection = new NameValueCollection();

    /// <summary>
    /// Set to the construction time, including when XmlSerializer creates the object; being a
    /// public field, it is still serialized.
    /// </summary>
    public DateTime DateTimeValue = DateTime.Now;
    #region Constructors

    public MMSMessage()
    { }
    #endregion

    #region Properties
    public String ToAddress
    {
        get { return m_toAddress; }
        set { m_toAddress = value; }
    }
    public String Subject
    {
        get { return m_subject; }
        set { m_subject = value; }
    }
    public String Message
    {
        get { return m_msg; }
        set { m_msg = value; }
    }

    [XmlArray("Slides")]
    [XmlArrayItem("Slide", typeof(Slide))]
    public ArrayList Slides
    {
        get { return m_Slides; }
        set { m_Slides = value; }
    }

    [XmlIgnore]
    public String PhoneNumber
    {
        get { return m_phoneNumber; }
        set { m_phoneNumber = value; }
    }
    [XmlIgnore]
    public String Password
    {
        get { return m_password; }
        set { m_password = value; }
    }
    #endregion
}
