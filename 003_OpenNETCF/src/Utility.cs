/*
 * Static helpers for the sysaDex app: a licence check, an update check, a connectivity probe,
 * launching browser pages, and path and phone-number formatting. AH drives the licence check. It
 * trusts a cached SettingConfig flag, then compares an MD5 of the phone number against a slice of
 * the key file stored beside the executable. It calls FB for a server refresh when the last check
 * date is old or unreadable. FB saves a fresh key and stamps SettingConfig.LastUpdateCheck, which
 * AH reads on its next call, so the two share that setting and the key file.
 */
using System;
using System.IO;
using System.Net;
using OpenNETCF.Drawing.Imaging;
using System.Collections.Specialized;
using System.Text.RegularExpressions;
using System.Collections;

/// <summary>
/// Summary description for Utility
/// </summary>
public class Utility
{
    private static string strGet = "GET", strPost = "POST";
    public static string Get
    {
        get { return strGet; }
    }
    public static string Post
    {
        get { return strPost; }
    }

    /// <summary>
    /// Returns true only when today is strictly later than a fixed cutoff date.
    /// </summary>
    public static bool ABW()
    {
        DateTime dt = new DateTime(2008, 06, 20);
        if (DateTime.Today > dt)
        {
            return true;
        }
        else
        {
            return false;
        }
    }

    public static bool AH()
    {
        // Once CheckStatus is true, every later call in the process returns here without touching
        // the key file or the network.
        if (SettingConfig.CheckStatus == true)
        {
            return SettingConfig.CheckStatus;        
        }

        // GetApplicationPath already ends with a backslash, so plain concatenation gives the full
        // path of the key file.
        string filepath = Utility.GetApplicationPath() + "sysadex.dll";        

        if (!File.Exists(filepath))
        {
            return false;
        }            
        
        Lid lid = XmlLoadSave.LoadLid(filepath);                                //Load the serialized file
        // The stored hash is the 32 characters starting at index 100. FB saves only 232-character
        // keys, which covers that slice; a shorter KEY makes Substring throw, and AH does not
        // catch it.
        string hashedValue = lid.KEY.Substring(100, 32);                        //get the djust the hash part

        string phoneNumber = MD5Hash.getMd5Hash(SettingConfig.PhoneNumber);

        // The comparison ignores case, so the stored hex may be upper or lower case. On a mismatch
        // the file is deleted and any delete error is swallowed, so later calls return false at
        // the File.Exists test until FB writes a new file.
        if (!MD5Hash.verifyMd5Hash(SettingConfig.PhoneNumber, hashedValue))
        {
            //Just in case
            try
            {
                File.Delete(filepath);                        
            }
            catch
            {
            }
            return false;
        }
        else
        {
            // This sets both the shared CheckStatus flag and the local decision to true. Later
            // calls return early at the first check whatever FB returns below.
            bool check2InetServer = SettingConfig.CheckStatus = true;

            //Check to see if last check is more than 15 days
            try
            {
                //MM/DD/YYYY
                string[] items = SettingConfig.LastUpdateCheck.Split('/');                
                // The date is read as month/day/year, the order FB writes it in. Missing parts or
                // non-numeric parts throw, and the catch then forces a server check.
                string year = items[2];
                string day = items[1];
                string month = items[0];
            
                DateTime lastCheckTime = new DateTime(int.Parse(year), int.Parse(month), int.Parse(day));
                DateTime dateTime = DateTime.Today;
                TimeSpan span = dateTime.Subtract(lastCheckTime);
                // The server check is skipped only when 0 to 15 days have passed. For example, a
                // last check 10 days ago gives span 10 and AH returns true; 16 days, or a date in
                // the future (negative span), falls through to FB.
                if (span.Days < 16)
                {
                    if (DateTime.Today.Subtract(lastCheckTime).Days >= 0)
                    {
                        check2InetServer = false;
                    }
                }
            }
            catch
            {
                check2InetServer = true;
            }
            
            return (check2InetServer == false) ? true : Utility.FB();
        }
    }

    public static bool FB()
    {
        bool RetContent = false;

        // Without a phone number there is nothing to send, so the method fails without any network
        // access.
        if (string.IsNullOrEmpty(SettingConfig.PhoneNumber))
        {
            return false;
        }

        string strAryRet = string.Empty;                
        try
        {
            string getDeviceID = OpenNETCF.WindowsCE.DeviceManagement.GetDeviceID();
            HttpClient client = new HttpClient();            
            NameValueCollection vars = new NameValueCollection();
            
            vars.Add("CHECK", SettingConfig.PhoneNumber);
            vars.Add("DEVICE_ID", getDeviceID);
            
            // The endpoint address is stored as Base64 and turned back into text with UTF-8 at run
            // time.
            byte[] base64DecodedBytes = Convert.FromBase64String("aHR0cDovL3NtbXMudmlzaW9uNS5jb20vYXV0aHZlcmlmeS5waHA=");   
            string httpverify = System.Text.Encoding.UTF8.GetString(base64DecodedBytes, 0, base64DecodedBytes.Length);
            
            strAryRet = client.UploadValues(httpverify, vars);

            if (!string.IsNullOrEmpty(strAryRet))
            {
                // Each tag that is absent from the response yields an empty string.
                string strKEY = getKeyInfo(strAryRet, @"<KEY>(.*?)</KEY>"), strDeviceID = getKeyInfo(strAryRet, @"<DEVICE_ID>(.*?)</DEVICE_ID>");
                string filepath = Utility.GetApplicationPath() + "sysadex.dll";

                // Only a key of exactly 232 characters is saved. Any other response removes the
                // cached key file, so AH's next file-based check fails.
                if (!string.IsNullOrEmpty(strKEY) && strKEY.Length == 232)
                {
                    Lid lid = new Lid();
                    lid.KEY = strKEY;
                    lid.DEVICE_ID = strDeviceID;
                
                    XmlLoadSave.SaveMessage(lid, filepath);                                        
                    // Month, day and year are written without zero padding, in the order AH splits
                    // and parses them.
                    SettingConfig.LastUpdateCheck = DateTime.Today.Month.ToString() + "/" + DateTime.Today.Day.ToString() + "/" + DateTime.Today.Year.ToString();
                    RetContent = true;
                }
                else
                {
                    try
                    {
                        File.Delete(filepath);
                    }
                    catch
                    {
                    }
                }
            }
        }
        catch (WebException we)
        {
            Logger.ErrorLog(we.Message);
        }
        catch (Exception ex)
        {
            Logger.ErrorLog(ex.Message);
        }

        return RetContent;        
    }

    /// <summary>
    /// Returns the first capture group of the first match with non-empty text, HTML-decoded and
    /// trimmed. For example, "&lt;KEY&gt; a&amp;amp;b &lt;/KEY&gt;" gives "a&amp;b". The lazy
    /// pattern stops at the first closing tag.
    /// </summary>
    private static string getKeyInfo(string containerTable, string regEx)
    {
        Regex rx = new Regex(regEx, RegexOptions.IgnoreCase);
        Match m = rx.Match(containerTable);                
        while (m.Success)
        {
            if (m.Groups[0].Value.Length > 0)
            {
                return HttpUtility.HtmlDecode(m.Groups[1].Value).Trim();                
            }
            m = rx.Match(containerTable, m.Index + m.Length);
        }

        return string.Empty;
    }

    /// <summary>
    /// When AH fails, the user sees the donation notice and the caller gets false.
    /// </summary>
    public static bool MFDDS()
    {
        if (Utility.AH() == false)
        {
            System.Windows.Forms.MessageBox.Show("Sorry. This feature is only available in the full version of sysaDex. To enable this feature, please donate a minimum of $5 to sysaDex. Upon donation, you will receive an email from HelpDesk with further information. If you do not receive an email from HelpDesk within 24 hours, you may send an email to helpdesk@support.example.");
            return false;
        }
        else
        {
            return true;
        }
    }

    /// <summary>
    /// Walks the tree breadth-first with a queue and deletes files only; the folders themselves
    /// remain. Errors on single files are ignored, and a start path that does not exist does
    /// nothing.
    /// </summary>
    public static void DeleteAllFiles(string StartingPath)
    {
        Queue FoldersToDelete = new Queue();

        DirectoryInfo Folder = new DirectoryInfo(StartingPath);

        if (Folder.Exists)
            FoldersToDelete.Enqueue(Folder);

        while (FoldersToDelete.Count > 0)
        {
            DirectoryInfo Parent = (DirectoryInfo)FoldersToDelete.Dequeue();

            foreach (FileInfo File in Parent.GetFiles())
            {
                try
                {
                    File.Delete();
                }
                catch
                {
                }
            }

            foreach (DirectoryInfo Child in Parent.GetDirectories())
                FoldersToDelete.Enqueue(Child);
        }

    }

    static public bool CheckUpdate()
    {
        bool RetContent = false;
        string tempString = string.Empty;
        try
        {            
            HttpClient client = new HttpClient();

            byte[] base64DecodedBytes = Convert.FromBase64String("aHR0cDovL3NtbXMudmlzaW9uNS5jb20vY2hlY2t2ZXIucGhwP2RvPWN1cnJlbnQ=");            
            string acquireVersionURL = System.Text.Encoding.UTF8.GetString(base64DecodedBytes, 0, base64DecodedBytes.Length);
            
            // The server returns a version string, or "INVALID", after which a second request is
            // sent with the UpdateError suffix and the result stays false.
            tempString = client.DownloadData(acquireVersionURL+SettingConfig.UpdatePredicate);

            if (!string.IsNullOrEmpty(tempString))
            {
                string trimCheckVersion = tempString.Trim();
                if (trimCheckVersion == "INVALID")
                {
                    client.DownloadData(acquireVersionURL + SettingConfig.UpdateError);
                }
                else
                {
                    Version serverVersion = new Version(trimCheckVersion);
                    // GetCallingAssembly gives the version of whichever assembly called
                    // CheckUpdate.
                    Version appVersion = System.Reflection.Assembly.GetCallingAssembly().GetName().Version;
                    if (appVersion < serverVersion)
                    {
                        RetContent = true;
                    }
                    else
                    {
                        RetContent = false;
                    }                
                }
            }
        }
        catch (WebException we)
        {
            Logger.ErrorLog(we.Message);
        }
        catch (Exception ex)
        {
            Logger.ErrorLog(ex.Message);            
        }
                
        return RetContent;        
    }

    public static void OpenHelpURL()
    {
        // The browser is launched through ProcessHandler, and its return value is not checked.
        ProcessHandler.CreateProcess("iexplore.exe", "http://sysadex.example/clienthelp.php");
    }

    public static void OpenDonationURL()
    {
        ProcessHandler.CreateProcess("iexplore.exe", "http://sysadex.example/donate.php");
    }

    public static void OpenDownloadURL()
    {
        ProcessHandler.CreateProcess("iexplore.exe", "http://sysadex.example/updates/smmssetupfull.cab");
    }

    public static bool GotInternet()
    {
        try
        {
            HttpWebRequest objHttpWebRequest = WebRequest.Create(SettingConfig.InetCheckURL) as HttpWebRequest;
            using (HttpWebResponse objHttpWebResponse = (HttpWebResponse)objHttpWebRequest.GetResponse())
            {
                // The response is already held, so aborting the request does not affect the status
                // check below.
                objHttpWebRequest.Abort();

                // Only status 200 counts as online; any other status, or any exception, gives
                // false.
                if(objHttpWebResponse.StatusCode == HttpStatusCode.OK)
                {
                    return true;
                }
            }
        }
        catch (WebException we) 
        {
			Logger.ErrorLog(we.Message);			
			return false;
        }
        catch (Exception ex) 
        {
			Logger.ErrorLog(ex.Message);
			return false;
        }

		return false;
    }
    
    public static string GetFileNameAsJPEG(string path)
    {
        // For example, "\Docs\pic.bmp" becomes "pic.jpg".
        return Path.GetFileName(Path.ChangeExtension(path, ".jpg"));        
    }

    public static Match getRegularExpressionMatches(string RegEx, string InputStr)
    {
        Regex rx = new Regex(RegEx, RegexOptions.IgnoreCase);
        return rx.Match(InputStr);
    }

    public static string FormatPhoneNumber(string number)
    {
        // Input without '@' is stripped to digits, so "(555) 010-2000" gives "5550102000". Input
        // with '@' is returned unchanged. A null number throws here.
        if (number.IndexOf('@') == -1)
        {
            Regex rx = new Regex("[^0-9]");
            return rx.Replace(number, "");
        }
        else
        {
            return number;
        }
    }

    public static string GetApplicationPath()
    {
        string filepath = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase;        
        // CodeBase is a URI; LocalPath turns it into a file path, and the trailing backslash lets
        // callers append file names directly.
        return Path.GetDirectoryName(new Uri(filepath).LocalPath) + "\\";
    }

    public static string GetApplicationPathEXE()
    {
        return Utility.GetApplicationPath() + "sysaDex.exe"; 
    }
}
