/*
 * Scrapes a picture-messaging web site so it can read, save and delete a user's messages, cache
 * their media locally, and send a new multimedia message. All requests go through one shared web
 * client, and each method sets that client's UserAgent before it makes its calls. Sending is a
 * chain of calls that share state through fields: login posts the credentials, setupAlbum finds or
 * creates a holding album and stores its ID in tempAlbumID, uploadSend and sendMsg use that ID
 * with the slides of mmsMsg, and cleanUp deletes the album again. Message lists are read by
 * following pager links page by page, and every field of each message is pulled out with regular
 * expressions supplied by an IMessageConfig. Most public methods report failure by returning a
 * user-facing message, and they return an empty string on success.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Net;
using System.Collections.Generic;
using System.Text.RegularExpressions;


/// <summary>
/// Each instance holds one user's credentials, the message to send and the current holding album,
/// so a send sequence should run on a single instance.
/// </summary>
public class ElleVia
{
    /// <summary>
    /// Phone number posted as the login field by login(bool).
    /// </summary>
    private string m_userNumber = String.Empty;
    /// <summary>
    /// Password posted alongside the phone number by login(bool).
    /// </summary>
    private string m_userPassword = String.Empty;
    /// <summary>
    /// Message whose slides, address, subject and text are read by uploadSend, sendMsg and
    /// getCaption. Only the three-argument constructor sets it, so with the other constructors
    /// those methods fail and land in their catch blocks.
    /// </summary>
    private MMSMessage mmsMsg;
    public bool isSendDisabled = false;
    /// <summary>
    /// ID of the holding album. It starts empty, setupAlbum and preCleanup fill it, and uploadSend,
    /// sendMsg and cleanUp read it, so one of the first two must run before any of the last three.
    /// </summary>
    private string tempAlbumID = String.Empty;
    /// <summary>
    /// A single client instance is used for every request in the class, so calls made on one
    /// instance all share it.
    /// </summary>
    private HttpClient pdaWebClient = new HttpClient();

    public string PhoneNumber
    {
        get
        {
            return m_userNumber;
        }
        set
        {
            m_userNumber = value;
        }
    }

    public string Password
    {
        get
        {
            return m_userPassword;
        }
        set
        {
            m_userPassword = value;
        }
    }

    public ElleVia()
    {
    }

    /// <summary>
    /// Sets the credentials only. mmsMsg stays null, which is enough for reading, saving and
    /// deleting messages but not for sending.
    /// </summary>
    public ElleVia(string uname, string upass)
    {
        m_userNumber = uname;
        m_userPassword = upass;
    }

    public ElleVia(string uname, string upass, MMSMessage MMSMessage)
    {
        m_userNumber = uname;
        m_userPassword = upass;
        this.mmsMsg = MMSMessage;
    }

    /// <summary>
    /// Returns the HTML-decoded group 1 of the first match of the configured subject pattern that
    /// has text, or an empty string when nothing matches. For example, a captured "A &amp;amp; B"
    /// becomes "A &amp; B".
    /// </summary>
    private string getMsgSubject(string containerTable, IMessageConfig msgConfig)
    {
        Regex regexSubject = new Regex(msgConfig.MsgSubReg, RegexOptions.IgnoreCase);
        Match matchSubject = regexSubject.Match(containerTable);
        while (matchSubject.Success)
        {
            if (matchSubject.Groups[0].Value.Length > 0)
            {
                return HttpUtility.HtmlDecode(matchSubject.Groups[1].Value);
            }
            //searching for next match
            matchSubject = regexSubject.Match(containerTable, matchSubject.Index + matchSubject.Length);
        }
        return String.Empty;
    }
    /// <summary>
    /// Works like getMsgSubject but uses the sender pattern of the configuration.
    /// </summary>
    private string getMsgFrom(string containerTable, IMessageConfig msgConfig)
    {
        Regex regexFrom = new Regex(msgConfig.MsgFromReg, RegexOptions.IgnoreCase);
        Match matchFrom = regexFrom.Match(containerTable);
        while (matchFrom.Success)
        {
            if (matchFrom.Groups[0].Value.Length > 0)
            {
                return HttpUtility.HtmlDecode(matchFrom.Groups[1].Value);
            }
            //searching for next match
            matchFrom = regexFrom.Match(containerTable, matchFrom.Index + matchFrom.Length);
        }

        return String.Empty;
    }
    /// <summary>
    /// Fallback memo reader that needs no pattern. It takes the text between the fixed class marker
    /// and the next closing pre tag after it, so for class="viewMailPlainTextMemo"&gt;Hi &amp;amp;
    /// bye&lt;/pre&gt; it returns "Hi &amp; bye". If the marker is absent it returns an empty
    /// string.
    /// </summary>
    private string getMsgMemo(string containerTable)
    {
        string MsgMemoRegBegin = "class=\"viewMailPlainTextMemo\">";
        string MsgMemoRegEnd = "</pre>";
        if (containerTable.IndexOf(MsgMemoRegBegin) != -1)
        {
            int beginIndex = containerTable.IndexOf(MsgMemoRegBegin) + MsgMemoRegBegin.Length;
            int endIndex = containerTable.IndexOf(MsgMemoRegEnd, beginIndex);
            string strNew = containerTable.Substring(beginIndex, endIndex - beginIndex);
            return HttpUtility.HtmlDecode(strNew);
        }

        return String.Empty;
    }
    /// <summary>
    /// Pattern-based memo reader. IncomingMessages tries it first and calls the marker-based
    /// overload only when this one returns empty.
    /// </summary>
    private string getMsgMemo(string containerTable, IMessageConfig msgConfig)
    {
        Regex regexMemo = new Regex(msgConfig.MsgMemoReg, RegexOptions.IgnoreCase);
        Match matchMemo = regexMemo.Match(containerTable);
        while (matchMemo.Success)
        {
            if (matchMemo.Groups[0].Value.Length > 0)
            {
                return HttpUtility.HtmlDecode(matchMemo.Groups[1].Value);
            }
            //searching for next match
            matchMemo = regexMemo.Match(containerTable, matchMemo.Index + matchMemo.Length);
        }
        return String.Empty;
    }
    /// <summary>
    /// Like the other single-field readers, but it also trims the decoded date text, so " 5/1 "
    /// comes back as "5/1".
    /// </summary>
    private string getMsgRecv(string containerTable, IMessageConfig msgConfig)
    {
        Regex regexRecv = new Regex(msgConfig.MsgRecvReg, RegexOptions.IgnoreCase);
        Match matchRecv = regexRecv.Match(containerTable);
        while (matchRecv.Success)
        {
            if (matchRecv.Groups[0].Value.Length > 0)
            {
                return HttpUtility.HtmlDecode(matchRecv.Groups[1].Value).Trim();
            }
            //searching for next match
            matchRecv = regexRecv.Match(containerTable, matchRecv.Index + matchRecv.Length);
        }

        return String.Empty;
    }

    /// <summary>
    /// Collects every distinct group-1 value of the picture pattern in page order. An ID that
    /// appears twice, such as a thumbnail and its link, is kept once.
    /// </summary>
    private ArrayList getMsgPics(string containerTable, IMessageConfig msgConfig)
    {
        ArrayList result = new ArrayList();
        Regex regexPix = new Regex(msgConfig.MsgPixReg, RegexOptions.IgnoreCase);
        Match matchPix = regexPix.Match(containerTable);
        while (matchPix.Success)
        {
            if (matchPix.Groups[0].Value.Length > 0)
            {
                string id = matchPix.Groups[1].Value;
                if (!result.Contains(id))
                {
                    result.Add(id);
                }
            }
            //searching for next match
            matchPix = regexPix.Match(containerTable, matchPix.Index + matchPix.Length);
        }
        return result;
    }

    /// <summary>
    /// Collects distinct video IDs in page order in the same way that getMsgPics collects picture
    /// IDs.
    /// </summary>
    private ArrayList getMsgVids(string containerTable, IMessageConfig msgConfig)
    {
        ArrayList result = new ArrayList();
        Regex regexVid = new Regex(msgConfig.MsgVidReg, RegexOptions.IgnoreCase);
        Match matchVid = regexVid.Match(containerTable);
        while (matchVid.Success)
        {
            if (matchVid.Groups[0].Value.Length > 0)
            {
                string id = matchVid.Groups[1].Value;
                if (!result.Contains(id))
                {
                    result.Add(id);
                }
            }
            //searching for next match
            matchVid = regexVid.Match(containerTable, matchVid.Index + matchVid.Length);
        }
        return result;
    }

    #region History Functions
    /// <summary>
    /// A LastNum of 0 means no count limit, so every page of the folder is read.
    /// </summary>
    public PMMessageCollection InboxMessages()
    {
        return this.IncomingMessages(0, MessageConfig.ConfigType.Inbox);
    }
    public PMMessageCollection SentMessages()
    {
        return this.IncomingMessages(0, MessageConfig.ConfigType.Sent);
    }

    public PMMessageCollection SavedMessages()
    {
        return this.IncomingMessages(0, MessageConfig.ConfigType.Saved);
    }

    /// <summary>
    /// Same as the full overload with no cache of earlier messages, so the detail page of every
    /// message is downloaded.
    /// </summary>
    public PMMessageCollection IncomingMessages(int LastNum, MessageConfig.ConfigType cType)
    {
        return this.IncomingMessages(LastNum, cType, null, false);
    }

    /// <summary>
    /// Reads a message folder page by page. Each ID found on a list page becomes a PMMessage, taken
    /// from hash when hash already holds that ID and otherwise parsed from its detail page. LastNum
    /// above 0 stops the read once that many messages are collected. WebException and
    /// ArgumentNullException are logged and turn the result into null, and other exceptions reach
    /// the caller.
    /// </summary>
    public PMMessageCollection IncomingMessages(int LastNum, MessageConfig.ConfigType cType, SortedList hash, bool quick)
    {
        IMessageConfig msgConfig = MessageConfig.CreateMessageConfig(cType);
        bool following = true;
        try
        {
            pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";
            // global PMMessage read back result
            PMMessageCollection pmMsgCollections = new PMMessageCollection();

            // storage for processing pages queue
            Queue<string> queue = new Queue<string>();

            // queue
            queue.Enqueue(msgConfig.MessageList);

            // storage for messages ID
            ArrayList processedIDQueue = new ArrayList();

            // The queue holds at most one pending page at a time, because each pass enqueues only
            // one next link.
            while (queue.Count > 0)
            {
                string url = queue.Dequeue();
                if (String.IsNullOrEmpty(url))
                {
                    continue;
                }

                // for Sent message, we only retrive the last i pages
                if (LastNum > 0)
                {
                    // Checked again here so a limit reached on the previous page stops the loop
                    // before another page is downloaded.
                    if (pmMsgCollections.Messages.Count >= LastNum)
                    {
                        // clear the queue to stop process
                        queue.Clear();
                        break;
                    }
                }

                // regex to retrive message id
                Regex regexMsgID = new Regex(msgConfig.MessageListMsgIDReg, RegexOptions.IgnoreCase);
                // The list page is kept for two scans: message IDs first, then the pager link.
                string containerTables = pdaWebClient.DownloadData(url);
                Match matchMsgID = regexMsgID.Match(containerTables);
                while (matchMsgID.Success)
                {
                    if (matchMsgID.Groups[0].Value.Length > 0)
                    {
                        string msgID = matchMsgID.Groups[1].Value;

                        // skip matches without an ID
                        if (!String.IsNullOrEmpty(msgID))
                        {
                            // for Sent message, we only retrive last i pages
                            if (LastNum > 0)
                            {
                                // With LastNum 5, the sixth ID on a page hits this check and
                                // leaves the inner loop. A next link may still be queued below,
                                // but the check at the top of the outer loop stops before that
                                // page is fetched.
                                if (pmMsgCollections.Messages.Count >= LastNum)
                                {
                                    queue.Clear();
                                    break;
                                }
                            }

                            // checking duplication
                            if (!processedIDQueue.Contains(msgID))
                            { // not process yet  

                                // A caller can pass messages it already holds, keyed by ID, so
                                // they are reused without another detail download.
                                if (hash != null && hash.ContainsKey(msgID))
                                {
                                    PMMessage tmpMsg = (PMMessage)hash[msgID];
                                    pmMsgCollections.Messages.Add(tmpMsg);
                                }
                                else
                                {
                                    PMMessage pmsgNew = new PMMessage();
                                    pmsgNew.MessageID = msgID;

                                    // download message detail
                                    string msgDetail = pdaWebClient.DownloadData(String.Format(msgConfig.MessageDetails, msgID));

                                    // An empty detail page still adds a message that carries only
                                    // its ID.
                                    if (!String.IsNullOrEmpty(msgDetail))
                                    {
                                        // parse message
                                        pmsgNew.Subject = this.getMsgSubject(msgDetail, msgConfig);
                                        pmsgNew.From = this.getMsgFrom(msgDetail, msgConfig);
                                        pmsgNew.Message = this.getMsgMemo(msgDetail, msgConfig);
                                        // fall back to a plain text search when the regex finds nothing
                                        if (String.IsNullOrEmpty(pmsgNew.Message))
                                        {
                                            pmsgNew.Message = this.getMsgMemo(msgDetail);
                                        }
                                        pmsgNew.RecvDate = this.getMsgRecv(msgDetail, msgConfig);
                                        pmsgNew.PictureIDs = this.getMsgPics(msgDetail, msgConfig);
                                        pmsgNew.VideoIDs = this.getMsgVids(msgDetail, msgConfig);

                                        // Only the first picture, or the first video when there is
                                        // no picture, has its thumbnail cached, and the call's
                                        // returned error text is ignored.
                                        if (pmsgNew.PictureIDs.Count > 0)
                                        {
                                            string imageID = (string)pmsgNew.PictureIDs[0];
                                            if (!String.IsNullOrEmpty(imageID))
                                            {
                                                this.DownloadThumbnail(imageID, MessageConfig.MediaType.Image, cType);
                                            }
                                        }
                                        else if (pmsgNew.VideoIDs.Count > 0)
                                        {
                                            string vidID = (string)pmsgNew.VideoIDs[0];
                                            if (!String.IsNullOrEmpty(vidID))
                                            {
                                                this.DownloadThumbnail(vidID, MessageConfig.MediaType.Video, cType);
                                            }
                                        }
                                    }
                                    pmMsgCollections.Messages.Add(pmsgNew);
                                }
                                // add a signature
                                processedIDQueue.Add(msgID);
                            }
                        }
                    }
                    // The next search starts right after the current match so the loop moves
                    // forward through the page.
                    matchMsgID = regexMsgID.Match(containerTables, matchMsgID.Index + matchMsgID.Length);
                }

                if (!following)
                {
                    break;
                }

                // find next valid link
                string nextURL = String.Empty;
                // processedIDQueue holds pager URIs as well as message IDs, so a link seen earlier
                // is never followed again, which stops the read from cycling between pages. When a
                // page has several unseen links, every one is marked as seen but only the last
                // becomes nextURL.
                Regex regexMsgPagerLink = new Regex(msgConfig.MessageNextLink, RegexOptions.IgnoreCase);
                Match matchLink = regexMsgPagerLink.Match(containerTables);
                while (matchLink.Success)
                {
                    if (matchLink.Groups[0].Value.Length > 0)
                    {
                        string uri = matchLink.Groups[1].Value;
                        if (!String.IsNullOrEmpty(uri))
                        {
                            if (!processedIDQueue.Contains(uri))
                            {
                                nextURL = msgConfig.BaseURL + uri;
                                processedIDQueue.Add(uri); // mark it processed
                            }
                        }
                    }
                    matchLink = regexMsgPagerLink.Match(containerTables, matchLink.Index + matchLink.Length);
                }

                if (!String.IsNullOrEmpty(nextURL))
                {
                    queue.Enqueue(nextURL);
                }
            }

            return pmMsgCollections;
        }
        catch (WebException we)
        {
            Logger.ErrorLog(we.Message);
        }
        catch (ArgumentNullException ane)
        {
            Logger.ErrorLog(ane.Message);
        }
        return null;
    }
    /// <summary>
    /// Sends the delete request built from the configuration's URL template and the ID. Any
    /// exception is logged and swallowed, so the caller gets no sign of failure.
    /// </summary>
    public void DeleteMessage(string messageID, MessageConfig.ConfigType cType)
    {
        IMessageConfig msgConfig = MessageConfig.CreateMessageConfig(cType);
        try
        {
            pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";
            pdaWebClient.DownloadData(String.Format(msgConfig.MessageDelete, messageID));
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
        }
    }
        /// <summary>
        /// Works like DeleteMessage but uses the save URL template of the configuration.
        /// </summary>
        public void SaveMessage(string messageID, MessageConfig.ConfigType cType)
    {
        IMessageConfig msgConfig = MessageConfig.CreateMessageConfig(cType);
        try
        {
            pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";
            pdaWebClient.DownloadData(String.Format(msgConfig.MessageSave, messageID));
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
        }
    }

    #endregion //Retrive inbox

    #region Pic Downloader

    /// <summary>
    /// The size string fills slot {1} of the thumbnail URL template and is passed through
    /// unchanged.
    /// </summary>
    public string DownloadThumbnail(string ImageId, MessageConfig.MediaType mediaType, MessageConfig.ConfigType cType)
    {
        return DownloadToCache(ImageId, MessageConfig.MediaSize.Thumbnail, mediaType, @"35,35&border=0,0,0,0,0,0,0,0,0&squareoutput=0,0,0", cType);
    }

    /// <summary>
    /// Medium copies share the thumbnail branch of DownloadToCache but go to the separate medium
    /// cache folder.
    /// </summary>
    public string DownloadMediumThumbnail(string ImageId, MessageConfig.MediaType mediaType, MessageConfig.ConfigType cType)
    {
        return DownloadToCache(ImageId, MessageConfig.MediaSize.Medium, mediaType, "220", cType);
    }

    /// <summary>
    /// Originals are passed an empty size string and are saved to the user's picture folder rather
    /// than the cache.
    /// </summary>
    public string DownloadOriginal(string ImageId, MessageConfig.MediaType mediaType, MessageConfig.ConfigType cType)
    {
        return DownloadToCache(ImageId, MessageConfig.MediaSize.Original, mediaType, "", cType);
    }

    /// <summary>
    /// Builds the local file path first and downloads only when no file exists there, so a file
    /// fetched once is served from disk afterwards. It returns an empty string on success, and a
    /// user-facing message for WebException or ArgumentNullException. The path returned on success
    /// is not included, so callers rebuild it from the same rules.
    /// </summary>
    private string DownloadToCache(string ImageId, MessageConfig.MediaSize mediaSize, MessageConfig.MediaType mediaType, string thumbSize, MessageConfig.ConfigType cType)
    {
        string strDownloadReturn = string.Empty;

        IMessageConfig msgConfig = MessageConfig.CreateMessageConfig(cType);

        pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";

        try
        {
            string cachePath = string.Empty;
            string loadPath = string.Empty;
            if (mediaSize == MessageConfig.MediaSize.Thumbnail || mediaSize == MessageConfig.MediaSize.Medium)
            {
                // Thumbnail picture is those displayed on the messages page
                if (mediaSize == MessageConfig.MediaSize.Thumbnail)
                {
                    // Thumbnails and medium images are always stored as .jpg, even for videos,
                    // because what is cached is the preview image.
                    loadPath = Utility.GetApplicationPath() + @"cache\thumbs\" + getCacheFileName(ImageId) + ".jpg";
                }
                else
                {
                    loadPath = Utility.GetApplicationPath() + @"cache\medium\" + getCacheFileName(ImageId) + ".jpg";
                }
                // An existing file counts as cached whatever its content, so a partial file from
                // an earlier failed download is not replaced.
                if (!System.IO.File.Exists(loadPath))
                {
                    if (mediaType == MessageConfig.MediaType.Video)
                    {
                        cachePath = String.Format(msgConfig.MessageVidThumbnail, ImageId, thumbSize);
                        pdaWebClient.DownloadFile(cachePath, loadPath);
                    }
                    else
                    {
                        cachePath = String.Format(msgConfig.MessagePicThumbnail, ImageId, thumbSize);
                        pdaWebClient.DownloadFile(cachePath, loadPath);
                    }
                }
            }
            else
            { //Original is the picture sent with the orginal resolution, the actual picture before the shrinking 
                if (mediaType == MessageConfig.MediaType.Video)
                {
                    // Original videos keep a .3gp extension, and original pictures are saved as
                    // .jpg.
                    loadPath = SettingConfig.SavePictureLocation + getCacheFileName(ImageId) + ".3gp";
                }
                else
                {
                    loadPath = SettingConfig.SavePictureLocation + getCacheFileName(ImageId) + ".jpg";
                }

                if (!System.IO.File.Exists(loadPath))
                {
                    if (mediaType == MessageConfig.MediaType.Video)
                    {
                        // This download of an original video is the only one in the method that
                        // sets the handheld-browser agent, and that agent stays on the shared
                        // client afterwards.
                        pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; en-US; 240x320)";
                        cachePath = String.Format(msgConfig.MessageVidOrg, ImageId, thumbSize);
                        pdaWebClient.DownloadFile(cachePath, loadPath);
                    }
                    else
                    {
                        cachePath = String.Format(msgConfig.MessagePicOrg, ImageId, thumbSize);
                        pdaWebClient.DownloadFile(cachePath, loadPath);
                    }
                }
            }
        }
        catch (WebException we)
        {
            Logger.ErrorLog(we.Message);
            strDownloadReturn = "Connection Failure! Make sure you are connected to the Internet.";
        }
        catch (ArgumentNullException ane)
        {
            Logger.ErrorLog(ane.Message);
            strDownloadReturn = "Your phone number and password do not match! Message not sent!";
        }

        return strDownloadReturn;


    }

    /// <summary>
    /// Turns both slash kinds into dashes so an ID cannot reach into subfolders, for example
    /// "a/b\c" becomes "a-b-c".
    /// </summary>
    private static string getCacheFileName(string mediaId)
    {
        return mediaId.Replace('/', '-').Replace('\\', '-');
    }
    #endregion

    #region Users Interactions

    // login and authen
    public string login()
    {
        return this.login(true);
    }
    /// <summary>
    /// Posts the login form. normalLogin picks between two handheld browser agents that differ only
    /// in the language tag. The method returns an empty string when the reply contains "album" in
    /// any case, and an error message otherwise or on failure.
    /// </summary>
    public string login(bool normalLogin)
    {
        string strLoginReturn = String.Empty;

        try
        {
            //hidden field regex
            Regex regexCredential = new Regex("type=\"hidden\" name=\"(.*?)\" value=\"(.*?)\"", RegexOptions.IgnoreCase);
            // Each hidden input of the login page is copied into the form so its values are posted
            // back with the credentials.
            NameValueCollection theFields = new NameValueCollection();
            // collect hidden field
            string containerTables = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/pda/");
            Match matchCredential = regexCredential.Match(containerTables);
            while (matchCredential.Success)
            {
                if (matchCredential.Groups[0].Value.Length > 0)
                {
                    theFields.Add(matchCredential.Groups[1].Value, matchCredential.Groups[2].Value);
                }
                matchCredential = regexCredential.Match(containerTables, matchCredential.Index + matchCredential.Length);
            }

            // Credentials go in after the hidden fields, so a hidden field with the same name ends
            // up with both values under one key.
            theFields.Add("login", PhoneNumber);
            theFields.Add("password", Password);
            if (normalLogin)
            {
                pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; en-US; 240x320)";
            }
            else
            {
                pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; 240x320)";
            }
            // The referer is set to the login page before the form is posted, and it stays on the
            // shared client for later requests.
            pdaWebClient.Referer = "http://pictures.sprintpcs.com/pda/";
            //checking return string
            string strResult = pdaWebClient.UploadValues("http://pictures.sprintpcs.com/authenticate.jsp", theFields);
            if (strResult.ToLower().IndexOf("album") == -1)
            {
                strLoginReturn = "Your phone number and password do not match! Message not sent!";
            }
        }
        catch (WebException we)
        {
            Logger.ErrorLog(we.Message);
            strLoginReturn = "Connection Failure! Make sure you are connected to the Internet.";
        }
        catch (ArgumentNullException ane)
        {
            Logger.ErrorLog(ane.Message);
            strLoginReturn = "Your phone number and password do not match! Message not sent!";
        }

        return strLoginReturn;

    }

    /// <summary>
    /// Ensures the fixed-title holding album exists, creating it from its form when the album list
    /// lacks the title, then reads its containerID into tempAlbumID. The list is downloaded again
    /// after the create step so the ID comes from the server rather than from the create reply. Any
    /// exception becomes the credentials error message.
    /// </summary>
    public string setupAlbum()
    {
        string strSetupAlbumReturn = String.Empty;
        try
        {
            Regex regCredential = new Regex("type=\"hidden\" name=\"(.*?)\" value=\"(.*?)\"", RegexOptions.IgnoreCase);
            Match matchCredential;

            // first step, figure out a album to hold temp message
            string albumResult = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/pda/album/index.do?page=");
            // The title is found by a plain case-insensitive substring test on the whole page, so
            // the title appearing anywhere counts as present.
            bool haveAlbumTitled = albumResult.ToLower().IndexOf("PixMailUpload".ToLower()) != -1;
            if (!haveAlbumTitled)
            {
                albumResult = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/pda/album/create.do?clicksource=&page=");
                NameValueCollection newAlbum = new NameValueCollection();
                matchCredential = regCredential.Match(albumResult);
                while (matchCredential.Success)
                {
                    if (matchCredential.Groups[0].Value.Length > 0)
                    {
                        newAlbum.Add(matchCredential.Groups[1].Value, matchCredential.Groups[2].Value);
                    }
                    matchCredential = regCredential.Match(albumResult, matchCredential.Index + matchCredential.Length);
                }
                newAlbum.Add("title", "PixMailUpload");
                // The reply is overwritten by the next download, so success is judged only by the
                // title check that follows.
                albumResult = pdaWebClient.UploadValues("http://pictures.sprintpcs.com/pda/album/createmodify.do?error=true", newAlbum);
            }

            albumResult = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/pda/album/index.do?page=");
            haveAlbumTitled = albumResult.ToLower().IndexOf("PixMailUpload".ToLower()) != -1;
            if (haveAlbumTitled)
            {
                string EditAlbumURL = String.Empty;
                // Captures the link between the album title and its "edit" label. If several
                // match, the last one wins because the loop keeps overwriting.
                Regex regEditAlbum = new Regex("PixMailUpload\\s*\\(<A[^>]*?HREF\\s*=\\s*[\"']?([^'\" >]+?)[ '\"]?>edit", RegexOptions.IgnoreCase);
                matchCredential = regEditAlbum.Match(albumResult);
                while (matchCredential.Success)
                {
                    if (matchCredential.Groups[0].Value.Length > 0)
                    {
                        EditAlbumURL = matchCredential.Groups[1].Value;
                    }
                    matchCredential = regEditAlbum.Match(albumResult, matchCredential.Index + matchCredential.Length);
                }
                // For a link such as edit.do?containerID=123&page=, splitting on '&' gives
                // "edit.do?containerID=123" and "page=". The part with containerid= is split on
                // '=', and "123" is stored. If no link was found, tempAlbumID keeps its old value.
                string[] querys = EditAlbumURL.Split('&');
                foreach (string q in querys)
                {
                    if (q.ToLower().IndexOf("containerid=") != -1)
                    {
                        string[] kv = q.Split('=');
                        tempAlbumID = kv[1];
                    }
                }
            }
            else
            {
                strSetupAlbumReturn = "Album PixMailUpload was not created!";
            }
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
            strSetupAlbumReturn = "Your phone number and password do not match! Message not sent!";
        }


        return strSetupAlbumReturn;
    }
    /// <summary>
    /// Refreshes the upload form and posts every slide image into the album stored in tempAlbumID.
    /// It must follow setupAlbum and needs mmsMsg. Any exception yields the upload error message.
    /// </summary>
    public string uploadSend()
    {
        string strUploadReturn = String.Empty;
        //--------------------------------
        // upload file
        //--------------------------------
        
        // step 1, refresh auth token by fetch upload form page
        // and refresh file upload form field

        try
        {
            pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";
            // The hidden fields of this page are posted with the images, so the page is fetched
            // fresh on each upload.
            string uploadForm = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/upload/standard.do");

            NameValueCollection newAuthFileCount = new NameValueCollection();
            Regex regAuthFileCount = new Regex("type=\"hidden\" name=\"(.*?)\" value=\"(.*?)\"", RegexOptions.IgnoreCase);
            Match matchRegAuthFileCount = regAuthFileCount.Match(uploadForm);
            while (matchRegAuthFileCount.Success)
            {
                if (matchRegAuthFileCount.Groups[0].Value.Length > 0 &&
                    matchRegAuthFileCount.Groups[1].Value != "containerID")
                {
                    newAuthFileCount.Add(matchRegAuthFileCount.Groups[1].Value,
                    matchRegAuthFileCount.Groups[2].Value);
                }
                matchRegAuthFileCount = regAuthFileCount.Match(uploadForm, matchRegAuthFileCount.Index + matchRegAuthFileCount.Length);
            }
            // The page's own containerID field is skipped above and replaced here so the upload
            // lands in the holding album.
            newAuthFileCount.Add("containerID", tempAlbumID);

            //Step 2 Upload the File
            int imgloop = 0;

            NameValueCollection images = new NameValueCollection();

            // Slides are numbered from zero as image0, image1 and so on, in slide order.
            foreach (Slide image in mmsMsg.Slides)
            {
                images.Add("image" + (imgloop++).ToString(), image.FilePath);
            }
            // store the value
            int resoWidth = 640;
            int resoHeight = 480;
            // Maps the setting to a target size: 0 gives 0x0, 1 gives 320x240, 2 gives 640x480, 3
            // gives 1024x768, and any other value falls back to 640x480.
            switch (SettingConfig.SendResolution)
            {
                case 0: resoWidth = 0; resoHeight = 0; break;
                case 1: resoWidth = 320; resoHeight = 240; break;
                case 2: resoWidth = 640; resoHeight = 480; break;
                case 3: resoWidth = 1024; resoHeight = 768; break;
                default: resoWidth = 640; resoHeight = 480; break;
            }

            pdaWebClient.UploadImages("http://pictures.sprintpcs.com/ajax/media/standardUploadAtion.do?key=upload&containerType=ALBUM&sortCode=5", images, newAuthFileCount, true, resoWidth, resoHeight, System.Drawing.Imaging.ImageFormat.Jpeg);
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
            strUploadReturn = "Error uploading the pictures! Message not sent!";
        }
        return strUploadReturn;
    }
    /// <summary>
    /// Reads the uploaded elements from the holding album and posts one share form naming each
    /// element with its slide caption. Success requires a non-empty reply containing "sending". Any
    /// exception, including a null mmsMsg, yields the send error message.
    /// </summary>
    public string sendMsg()
    {
        string strSendReturn = String.Empty;

        Logger.DebugLog("SendMsg");

        try
        {
            string media = pdaWebClient.DownloadData(String.Format("http://pictures.sprintpcs.com/pda/photo/details.do?containerID={0}", tempAlbumID));

            // key list of containerID
            List<string> containerIDArray = new List<string>();
            // all keys are containerID, value are file names
            NameValueCollection modifiedMsg = new NameValueCollection();

            // Group 1 is the element reference and group 2 is the file name from the alt text.
            Regex regexContainerID = new Regex("elementid=(.*?)&?alt=\"(.*?)\"", RegexOptions.IgnoreCase);
            Match matchID = regexContainerID.Match(media);
            while (matchID.Success)
            {
                if (matchID.Groups[0].Value.Length > 0)
                {
                    containerIDArray.Add(matchID.Groups[1].Value);

                    // getting containerID
                    int indexPos = matchID.Groups[1].Value.IndexOf('&');
                    // The key is the text before the first '&', so a captured "42&page=1" is
                    // stored as "42". A repeated key keeps one entry in AllKeys, so each element
                    // is posted once.
                    modifiedMsg.Add(matchID.Groups[1].Value.Substring(0, indexPos), matchID.Groups[2].Value);
                }
                matchID = regexContainerID.Match(media, matchID.Index + matchID.Length);
            }

            NameValueCollection theFields = new NameValueCollection();
            theFields.Add("key", "shareMessage");
            theFields.Add("COMPOSER_OPTION", "SEND");
            theFields.Add("shareName", "PHOTO");
            theFields.Add("fromWebComposer", "true");
            theFields.Add("succeedURI", "/ajax/composer/confirm.do");
            theFields.Add("failURI", "/ajax/compose.do");
            theFields.Add("slide_messageId", "");
            theFields.Add("elementID", "");
            theFields.Add("toAddress", mmsMsg.ToAddress);
            theFields.Add("subject", HttpUtility.UrlEncode(mmsMsg.Subject));
            theFields.Add("tMemo", HttpUtility.UrlEncode(mmsMsg.Message));

            int i = 1;
            // Element fields are numbered from 1, so the first key becomes elementID1, message1
            // and typeCode1, and every element is typed as an image.
            foreach (string theKey in modifiedMsg.AllKeys)
            {
                int j = i++;
                theFields.Add("elementID" + j.ToString(), theKey);
                Logger.DebugLog("elementID" + j.ToString() + ": " + theKey);
                string caption = this.getCaption(modifiedMsg[theKey]);
                theFields.Add("message" + j.ToString(), caption);
                Logger.DebugLog("message" + j.ToString() + ": " + caption);
                theFields.Add("typeCode" + j.ToString(), "IMAGE");
                Logger.DebugLog("typeCode" + j.ToString() + ": IMAGE");
            }
            string sendResult = pdaWebClient.UploadValues("http://pictures.sprintpcs.com/ajax/composer/share.do", theFields);
            // The check is a case-insensitive substring test on the reply text.
            if (String.IsNullOrEmpty(sendResult) || sendResult.ToLower().IndexOf("sending") == -1)
            {
                Logger.ErrorLog("Error Sending");
                strSendReturn = "Error sending the message! Message not sent!";
            }
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
            strSendReturn = "Error sending the message! Message not sent!";
        }
        return strSendReturn;
    }
    /// <summary>
    /// Matches the scraped file name against each slide path after the JPEG name conversion,
    /// because uploaded files are listed under that converted name. The first match wins, and an
    /// empty caption is returned when no slide matches.
    /// </summary>
    private string getCaption(string fileName)
    {
        foreach (Slide slide in mmsMsg.Slides)
        {
            if (Utility.GetFileNameAsJPEG(slide.FilePath) == fileName)
            {
                return slide.Caption;
            }
        }
        return "";
    }
    /// <summary>
    /// Repeats the lookup half of setupAlbum without creating anything, so an album that already
    /// exists sets tempAlbumID and a following cleanUp deletes it. When the title is absent it
    /// returns the not-created message, and tempAlbumID is left unchanged.
    /// </summary>
    public string preCleanup()
    {
        string strPreCleanupReturn = String.Empty;
        try
        {
            Match matchCredential;

            // first step, figure out a album to hold temp message
            string albumResult = pdaWebClient.DownloadData("http://pictures.sprintpcs.com/pda/album/index.do?page=");
            bool haveAlbumTitled = albumResult.ToLower().IndexOf("PixMailUpload".ToLower()) != -1;
            if (haveAlbumTitled)
            {
                string EditAlbumURL = String.Empty;
                Regex regEditAlbum = new Regex("PixMailUpload\\s*\\(<A[^>]*?HREF\\s*=\\s*[\"']?([^'\" >]+?)[ '\"]?>edit", RegexOptions.IgnoreCase);
                matchCredential = regEditAlbum.Match(albumResult);
                while (matchCredential.Success)
                {
                    if (matchCredential.Groups[0].Value.Length > 0)
                    {
                        EditAlbumURL = matchCredential.Groups[1].Value;
                    }
                    matchCredential = regEditAlbum.Match(albumResult, matchCredential.Index + matchCredential.Length);
                }
                string[] querys = EditAlbumURL.Split('&');
                foreach (string q in querys)
                {
                    if (q.ToLower().IndexOf("containerid=") != -1)
                    {
                        string[] kv = q.Split('=');
                        tempAlbumID = kv[1];
                    }
                }
            }
            else
            {
                strPreCleanupReturn = "Album PixMailUpload was not created!";
            }
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
            strPreCleanupReturn = "Your phone number and password do not match! Message not sent!";
        }


        return strPreCleanupReturn;
    }

    /// <summary>
    /// Requests deletion of the album held in tempAlbumID. Errors are only logged, so callers get
    /// no sign of failure. If tempAlbumID is still empty, the request is sent with an empty
    /// containerID.
    /// </summary>
    public void cleanUp()
    {
        try
        {
            pdaWebClient.UserAgent = "Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; en-US; 240x320)";
            pdaWebClient.DownloadData(String.Format("http://pictures.sprintpcs.com/pda/album/deletemodify.do?key=delete&containerID={0}", tempAlbumID));
        }
        catch (Exception e)
        {
            Logger.ErrorLog(e.Message);
        }
    }
    #endregion
}
