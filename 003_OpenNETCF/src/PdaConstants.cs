/*
 * Holds the fixed strings a picture-mail client is built on: cache folder paths and cache file
 * names on the device, browser identity headers, and endpoint URLs for login, album and photo
 * pages, upload and message sending. It also holds regular expressions that pull values out of
 * fetched HTML and XML, and the prompts and messages shown to the user. Every member is a public
 * const, so callers get the values substituted at compile time and need no instance. Several URLs
 * carry string.Format placeholders or end in an open query parameter that the caller completes.
 */
using System;
using System.Linq;

public class PdaConstants
{
    public const String CacheFolder = @"cache\";
    /// <summary>
    /// Folder constants are relative and end in a backslash, so a file name can be appended
    /// directly; the const concatenation is folded at compile time and gives cache\thumbs\ here.
    /// </summary>
    public const String ThumbFolder = CacheFolder + @"thumbs\";
    public const String MediumFolder = CacheFolder + @"medium\";
    public const String OriginalFolder = CacheFolder + @"org\";
    public const String GraphicsFolder = @"GFX\";
    /// <summary>
    /// The three cache file names are bare names with no folder, so the caller decides where the
    /// inbox, sent and saved lists are stored.
    /// </summary>
    public const String CacheInbox = @"sysadex_inbox.xml";
    public const String CacheSent = @"sysadex_sent.xml";
    public const String CacheSaved = @"sysadex_saved.xml";


    /// <summary>
    /// The two mobile identities differ only by the language token; the two desktop identities
    /// below are the same string, but changing one does not change the other.
    /// </summary>
    public const string userAgent = @"Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; en-US; 240x320)";
    public const string userAgentVid = @"Mozilla/4.0 (compatible; MSIE 4.01; Windows CE; PPC; 240x320)";
    public const string ajaxUserAgent = @"Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";
    public const string rUserAgent = @"Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.0; .NET CLR 1.1.4322)";

    //Url Setup
    public const string loginPage = @"http://pictures.sprintpcs.com/pda/";
    public const string authUrl = @"http://pictures.sprintpcs.com/authenticate.jsp";
    /// <summary>
    /// Ends at page= with no value, so a page number must be appended before the request;
    /// createAlbumPage below follows the same pattern.
    /// </summary>
    public const string albumPage = @"http://pictures.sprintpcs.com/pda/album/index.do?page=";
    /// <summary>
    /// Format template where {0} is the album container ID; string.Format with 42 gives
    /// ...details.do?containerID=42.
    /// </summary>
    public const string viewAlbumPage = "http://pictures.sprintpcs.com/pda/photo/details.do?containerID={0}";
    /// <summary>
    /// Needs two arguments: {0} is the container ID and {1} is the element ID of the photo. Passing
    /// only one makes string.Format throw FormatException.
    /// </summary>
    public const string deletePicture = "http://pictures.sprintpcs.com/pda/photo/deleteconfirm.do?key=delete&page=2&containerID={0}&elementID={1}";
    public const string createAlbumPage = @"http://pictures.sprintpcs.com/pda/album/create.do?clicksource=&page=";
    public const string createAlbum = @"http://pictures.sprintpcs.com/pda/album/createmodify.do?error=true";
    public const string deleteAlbum = @"http://pictures.sprintpcs.com/pda/album/deletemodify.do?key=delete&containerID={0}";
    public const string filePrefix = @"Image";

    public const string uploadForm = @"http://pictures.sprintpcs.com/upload/standard.do";
    /// <summary>
    /// Upload target whose query fixes the container type to ALBUM and the sort code to 5.
    /// </summary>
    public const string uploadFiles = @"http://pictures.sprintpcs.com/ajax/media/standardUploadAtion.do?key=upload&containerType=ALBUM&sortCode=5";
    public const string sendMMS = @"http://pictures.sprintpcs.com/ajax/composer/share.do";

    //Parsing Setup
    public const string hiddenInputReg = @"type=""hidden"" name=""(.*?)"" value=""(.*?)""";
    /// <summary>
    /// Group 1 captures the href of the edit link that follows the temporary album title, without
    /// surrounding quotes. For PixMailUpload (&lt;A HREF="x.do?id=5"&gt;edit the capture is
    /// x.do?id=5. The title is written out literally here, so renaming tempAlbumTitle means
    /// changing this pattern too.
    /// </summary>
    public const string albumIdReg = @"PixMailUpload\s*\(<A[^>]*?HREF\s*=\s*[""']?([^'"" >]+?)[ '""]?>edit";
    /// <summary>
    /// Group 1 is the element ID, which lazily ends where an optional &amp; and alt=" begin; group
    /// 2 is the alt text up to the next quote. For elementid=123&amp;alt="Beach" the groups are 123
    /// and Beach.
    /// </summary>
    public const string pixReg = @"elementid=(.*?)&?alt=""(.*?)""";
    public const string persistentIdentifier = "mimevan.sysadex";
    /// <summary>
    /// A registry path with no hive, so the hive is chosen wherever the key is opened.
    /// </summary>
    public const string registryKey = @"SOFTWARE\sysaDexMail";

    //misc setup;
    public const string tempAlbumTitle = "PixMailUpload";
    /// <summary>
    /// The album messages hard-code the same title as tempAlbumTitle, so they must change together
    /// with it.
    /// </summary>
    public const string albumExistsMsg = "Album PixMailUpload aready exists!";
    public const string albumNotCreatedMsg = "Album PixMailUpload was not created!";
    public const string successMsg = @"Message sent!";
    public const string successLoginMsg = @"Successfull login!";
    public const string cancelledMsg = @"Message was cancelled by User.";
    public const string failMsg = @"Your phone number and password do not match! Message not sent!";
    public const string connectFail = @"Connection Failure! Make sure you are connected to the Internet.";
    public const string passwordNotSet = @"Your Picture Mail Phone Number and/or Password is not set, in settings!";
    public const string invalidFileType = "Invalid file types selected.";

    //textbox text
    public const string m_tbMsgText = "Click to Add Message";
    public const string m_tbCapText = "Insert Caption";
    public const string m_tbSubjectText = "You've got Picture Mail";

    //Not Available in Lite
    public const string m_tbVers = "Sorry. This feature is only available in the full version of sysaDex. To enable this feature, please donate a minimum of $5 to sysaDex. Upon donation, you will receive an email from PixDev with further information. If you do not receive an email from PixDev within 24 hours, you may send an email to pixdev@mail.example.";
    public const string clearCacheText = "Clear the message cache?";
    public const string newMessageText = "You have a new Multimedia Message. Would you like to download it?";
    public const string actText = "Thank You, very much. sysaDex is now activated! You may need to restart sysaDex, to enable all available features.";

    //Url locations
    public const string donationURL = "http://updates.example/donate.php";
    public const string helpURL = "http://updates.example/clienthelp.php";
    public const string downloadURL = "http://updates.example/updates/smmssetupfull.cab";
    public const string updateError = "INVALID";
    public const string newVersionText = "A new version is available, would you like to download it? If yes, IE will attempt to download new version and sysaDex will close.";
    public const string noUpdateText = "No updates available!";
    /// <summary>
    /// These three values are stored encoded rather than as readable URLs, unlike every other URL
    /// here, so they cannot be handed to a web request as they stand.
    /// </summary>
    public const string versionURL = "aHR0cDovL3NtbXMudmlzaW9uNS5jb20vY2hlY2t2ZXIucGhwP2RvPWN1cnJlbnQ=";
    public const string versionFeatureURL = "aHR0cDovL3NtbXMudmlzaW9uNS5jb20vY2hlY2t2ZXIucGhwP2RvPWN1cnJlbnRmZWF0dXJlcw==";
    public const string checkURL = "aHR0cDovL3NtbXMudmlzaW9uNS5jb20vYXV0aHZlcmlmeS5waHA=";
    /// <summary>
    /// Group 1 is the text between the first &lt;KEY&gt; and the next &lt;/KEY&gt;. With default
    /// options '.' does not match newlines, so a value split across lines fails to match. The
    /// DEVICE_ID pattern below works the same way.
    /// </summary>
    public const string keyReg = "<KEY>(.*?)</KEY>";
    public const string deviceReg = "<DEVICE_ID>(.*?)</DEVICE_ID>";
    public const string lidFile = "sysadex.dll";

    //misc.txt
    public const string enableRestart = "To enable this feature, you will need restart sysaDex after saving.";

    //EULA
    public const string EULA = @"This End-User License Agreement (""EULA"") is a legal agreement between you (either an individual or a single entity) and the mentioned author of this Software for the sysaDex PICTURE MAIL COMPOSER identified above (""sysaDex PICTURE MAIL COMPOSER""). By installing, copying, or otherwise using the sysaDex PICTURE MAIL COMPOSER, you agree to be bound by the terms of this EULA. If you do not agree to the terms of this EULA, do not download or use the sysaDex PICTURE MAIL COMPOSER.

sysaDex PICTURE MAIL COMPOSER LICENSE
The sysaDex PICTURE MAIL COMPOSER is protected by copyright laws and international copyright treaties, as well as other intellectual property laws and treaties. The sysaDex PICTURE MAIL COMPOSER is licensed, not sold.

1. The sysaDex PICTURE MAIL COMPOSER is donationware. You can use it for free, no registration is required. You are expressly prohibited from modifying, merging, selling, leasing, or redistributing in any matter, the sysaDex PICTURE MAIL COMPOSER or any portion thereof. You can make donations at http://updates.example/donate.php

2. GRANT OF LICENSE. This EULA grants you the following rights: Installation and Use. You may install and use an unlimited number of copies of the sysaDex PICTURE MAIL COMPOSER.

3. DESCRIPTION OF OTHER RIGHTS AND LIMITATIONS. Limitations on Reverse Engineering, Decompilation, and Disassembly. You may not reverse engineer, decompile, or disassemble the sysaDex PICTURE MAIL COMPOSER, except and only to the extent that such activity is expressly permitted by applicable law notwithstanding this limitation.

Software Transfer.
You may permanently transfer all of your rights under this EULA, provided the recipient agrees to the terms of this EULA.

Termination.
Without prejudice to any other rights, the Author of this Software may terminate this EULA if you fail to comply with the terms and conditions of this EULA. In such event, you must destroy all copies of the sysaDex PICTURE MAIL COMPOSER and all of its component parts.

4. COPYRIGHT. All title and copyrights in and to the sysaDex PICTURE MAIL COMPOSER (including but not limited to any images, photographs, animations, video, audio, music, text, and ""applets"" incorporated into the sysaDex PICTURE MAIL COMPOSER), the accompanying printed materials, and any copies of the sysaDex PICTURE MAIL COMPOSER are owned by the Author of this Software. The sysaDex PICTURE MAIL COMPOSER is protected by copyright laws and international treaty provisions. Therefore, you must treat the sysaDex PICTURE MAIL COMPOSER like any other copyrighted material except that you may install the sysaDex PICTURE MAIL COMPOSER on a single computer provided you keep the original solely for backup or archival purposes.

NO WARRANTIES.
The Author of this Software expressly disclaims any warranty for the sysaDex PICTURE MAIL COMPOSER. The sysaDex PICTURE MAIL COMPOSER and any related documentation is provided ""as is"" without warranty of any kind, either express or implied, including, without limitation, the implied warranties or merchantability, fitness for a particular purpose, or noninfringement. The entire risk arising out of use or performance of the sysaDex PICTURE MAIL COMPOSER remains with you.

NO LIABILITY FOR DAMAGES.
In no event shall the author of this Software be liable for any damages whatsoever (including, without limitation, damages for loss of business profits, business interruption, loss of business information, or any other pecuniary loss) arising out of the use of or inability to use this product, even if the Author of this Software has been advised of the possibility of such damages.";

}
