/*
 * Wraps HttpWebRequest to send GET requests, form posts and multipart file or image uploads, and
 * to download a file to disk, returning response bodies as strings. Requests from CreateRequest,
 * and those built by the upload and download methods, attach the Cookie header from the shared
 * Cookies property, which is assembled from m_cookieManager. Only GetResponseString reads
 * Set-Cookie from responses, so cookies are picked up through DownloadData and UploadValues and
 * then replayed on later requests from the same instance. UserAgent is applied by every request
 * path, while Referer and Accept are applied only in CreateRequest.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Net;
using System.Collections.Specialized;
using System.IO;
using System.Xml.Serialization;
using System.Xml.XPath;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

public class HttpClient {

    /// <summary>
    /// Cached Cookie header value; while it is empty the Cookies getter rebuilds it from
    /// m_cookieManager.
    /// </summary>
    private string m_cookies = string.Empty;
    private string m_userAgent = string.Empty;
    private string m_refererURL = string.Empty;
    private string m_Accept = string.Empty;
    /// <summary>
    /// Cookie names mapped to values taken from Set-Cookie headers; GetResponseString removes a
    /// name before adding it again, so each name holds one value.
    /// </summary>
    private NameValueCollection m_cookieManager = new NameValueCollection();
    /// <summary>
    /// Returns the cached header string and builds it from m_cookieManager only while the cache is
    /// empty; GetResponseString assigns a freshly built string after each Set-Cookie update, so for
    /// responses read there the cache follows the collection.
    /// </summary>
    private string Cookies {
        get {
            if (String.IsNullOrEmpty(m_cookies)) {
                m_cookies = BuildCookies(m_cookieManager);
            }
            return m_cookies;
        }
        set {
            m_cookies = value;
        }
    }

    #region "Properties"

    /// <summary>
    /// Sent as the User-Agent by every request this class makes; CreateRequest skips it when empty,
    /// while the upload and download methods assign it as is.
    /// </summary>
    public string UserAgent {
        get {
            return m_userAgent;
        }
        set {
            m_userAgent = value;
        }
    }

    /// <summary>
    /// Applied only by CreateRequest, and only when not empty.
    /// </summary>
    public string Accept {
        get {
            return m_Accept;
        }
        set {
            m_Accept = value;
        }
    }

    /// <summary>
    /// Applied only by CreateRequest, and only when not empty.
    /// </summary>
    public string Referer {
        get {
            return m_refererURL;
        }
        set {
            m_refererURL = value;
        }
    }

    #endregion

    /// <summary>
    /// Issues a GET, the HttpWebRequest default method, with the shared headers and returns the
    /// body as text, or null when GetResponseString catches an error; Abort is called only after
    /// the body has been read.
    /// </summary>
    public string DownloadData(string URL) {
        HttpWebRequest req = CreateRequest(URL);
        string rVal = GetResponseString(req);
        req.Abort();
        return rVal;

    }

    /// <summary>
    /// The request stream is written and closed in PostToForm before GetResponseString asks for the
    /// response, since HttpWebRequest must have the whole body before the response can be read.
    /// </summary>
    public string UploadValues(string URL, NameValueCollection fields) {
        HttpWebRequest req = CreateRequest(URL);
        PostToForm(req, fields);

        string rVal = GetResponseString(req);
        req.Abort();

        return rVal;
    }

    /// <summary>
    /// Sends Fields and then Files as one multipart/form-data POST and returns the response text.
    /// Files maps each form name to a local path whose bytes are streamed unchanged; exceptions
    /// from the request or from file reads reach the caller, and Set-Cookie in this response is not
    /// stored.
    /// </summary>
    public string UploadData(string url, NameValueCollection Files, NameValueCollection Fields) {
        

        // Open a connection
        HttpWebRequest HttpWReq = (HttpWebRequest)WebRequest.Create(url);
        HttpWReq.Method = "POST";
        // Buffering lets the body be written without setting ContentLength first, since the size
        // of the multipart body is never computed.
        HttpWReq.AllowWriteStreamBuffering = true;
        HttpWReq.Headers.Add("Cookie", Cookies);
        HttpWReq.UserAgent = m_userAgent;
        
        // You might need to change this depending on what the server is expecting.
        string boundary = "------------" + DateTime.Now.Ticks.ToString("x");

        // Get a stream for writing to
        HttpWReq.ContentType = string.Format("multipart/form-data; boundary={0}", boundary);
        // The boundary "--" + boundary is written once before the first part and again after every
        // part. Each part starts with the CRLF that ends the boundary line, and "--" after the last
        // boundary closes the body.
        string sEndBoundary = string.Format("--{0}", boundary);

            // StreamWriter defaults to UTF-8, so field names, values and file names are sent as
            // UTF-8 text.
            StreamWriter streamWrite = new StreamWriter(HttpWReq.GetRequestStream());
                //write the boundary
            streamWrite.Write(sEndBoundary);

            // Each field part is a CRLF, a Content-Disposition header, a blank line, the value, a
            // CRLF and the next boundary.
            foreach (string key in Fields.AllKeys) {
                streamWrite.Write("\r\nContent-Disposition: form-data; name=\"" + key + "\"\r\n\r\n");
                streamWrite.Write(Fields[key]);
                streamWrite.Write("\r\n");
                streamWrite.Write(sEndBoundary);
            }


            foreach (string key in Files.AllKeys) {
                // Only the file name part of the local path is sent, e.g. a path ending in
                // \docs\b.png gives filename "b.png".
                streamWrite.Write("\r\nContent-Disposition: form-data; name=\"" + key + "\"; filename=\"" + Path.GetFileName(Files[key]) + "\"\r\n");
                streamWrite.Write("Content-Type: application/octet-stream\r\n\r\n");
                // Header text and raw file bytes share one request stream, so the writer is
                // flushed before BaseStream is written, otherwise text still buffered in the
                // writer would land after the file data.
                streamWrite.Flush();

                //write the file.
                int rcount = 0;
                // Copies the file in 4096-byte chunks straight to the request stream, bypassing
                // the writer, so binary content is not text-encoded.
                byte[] buf = new byte[4096];
                using (FileStream inStream = new FileStream(Files[key], FileMode.Open, FileAccess.Read)) {
                    using (BinaryReader binRead = new BinaryReader(inStream)) {
                        while ((rcount = binRead.Read(buf, 0, buf.Length)) != 0) {
                            streamWrite.BaseStream.Write(buf, 0, rcount);
                        }
                    }
                }

                streamWrite.Write("\r\n");
                streamWrite.Write(sEndBoundary);
            }
            // Turns the last boundary written into the closing delimiter; with no fields and no
            // files the body is just "--boundary--" and a CRLF.
            streamWrite.Write("--\r\n");
            // Closing the writer also closes the request stream, which completes the body before
            // GetResponse is called.
            streamWrite.Close();


            // Read the response
            WebResponse webResponse = HttpWReq.GetResponse();
            Stream streamResponse = webResponse.GetResponseStream();
            StreamReader streamRead = new StreamReader(streamResponse);
            string Response = streamRead.ReadToEnd();

            HttpWReq.Abort();
            webResponse.Close();
            return Response;
    }

    /// <summary>
    /// Builds the same multipart body as UploadData, but each file is first copied to a temporary
    /// file under \Temp, resized and re-encoded with format when a size is given, and that copy is
    /// uploaded and then deleted. When copying or resizing throws, the original file is sent
    /// instead.
    /// </summary>
    public string UploadImages(string url, NameValueCollection Files, NameValueCollection Fields, bool resize, int desiredImageWidth, int desiredImageHeight, ImageFormat format) {

        // Open a connection
        HttpWebRequest HttpWReq = (HttpWebRequest)WebRequest.Create(url);
        HttpWReq.Method = "POST";
        HttpWReq.AllowWriteStreamBuffering = true;
        HttpWReq.Headers.Add("Cookie", Cookies);
        HttpWReq.UserAgent = m_userAgent;
        
        // You might need to change this depending on what the server is expecting.
        string boundary = "------------" + DateTime.Now.Ticks.ToString("x");

        // Get a stream for writing to
        HttpWReq.ContentType = string.Format("multipart/form-data; boundary={0}", boundary);
        string sEndBoundary = string.Format("--{0}", boundary);

        StreamWriter streamWrite = new StreamWriter(HttpWReq.GetRequestStream());
        //write the boundary
        streamWrite.Write(sEndBoundary);

        foreach (string key in Fields.AllKeys) {
            streamWrite.Write("\r\nContent-Disposition: form-data; name=\"" + key + "\"\r\n\r\n");
            streamWrite.Write(Fields[key]);
            streamWrite.Write("\r\n");
            streamWrite.Write(sEndBoundary);
        }

        foreach (string key in Files.AllKeys) {
            streamWrite.Write("\r\nContent-Disposition: form-data; name=\"" + key + "\"; filename=\"" + Utility.GetFileNameAsJPEG(Files[key]) + "\"\r\n");
            streamWrite.Write("Content-Type: application/octet-stream\r\n\r\n");
            streamWrite.Flush();

           
            //write the file.
            int rcount = 0;
            byte[] buf = new byte[4096];
            
            // A new PocketGuid per file gives each temporary copy its own name.
            string filename = "\\Temp\\" + PocketGuid.NewGuid() + ".jpg";
            try {
                string sourceFile = Files[key];
                // Width and height both 0 mean no resizing and the file is copied byte for byte;
                // any other pair goes through GraphicsUtil.ResizeImageEx and is saved in format.
                if (desiredImageWidth == 0 && desiredImageHeight == 0) {
                    File.Copy(sourceFile, filename);
                }
                else {
                    using (Bitmap resizedImage = GraphicsUtil.ResizeImageEx(sourceFile, desiredImageWidth, desiredImageHeight))
                    using (FileStream copy = File.Create(filename)) resizedImage.Save(copy, format);
                }
            } catch (Exception) {
                // After a failure the garbage collector runs and finalizers are awaited, then the
                // original path replaces the temporary one so the unmodified source file is
                // uploaded.
                GC.Collect();
                GC.WaitForPendingFinalizers();
                filename = Files[key];
            }

            using (FileStream inStream = new FileStream(filename, FileMode.Open, FileAccess.Read)) {
                using (BinaryReader binRead = new BinaryReader(inStream)) {
                    while ((rcount = binRead.Read(buf, 0, buf.Length)) != 0) {
                        streamWrite.BaseStream.Write(buf, 0, rcount);
                    }
                }
                // Disposing binRead has already closed inStream, so the file is not held open
                // here; the temporary copy is deleted only when one was made, and the source file
                // is kept when the fallback path is in use.
                if (filename != Files[key]) File.Delete(filename);
            }

            streamWrite.Write("\r\n");
            streamWrite.Write(sEndBoundary);
        }
        streamWrite.Write("--\r\n");
        streamWrite.Close();


        // Read the response
        WebResponse webResponse = HttpWReq.GetResponse();
        Stream streamResponse = webResponse.GetResponseStream();
        StreamReader streamRead = new StreamReader(streamResponse);
        string Response = streamRead.ReadToEnd();

        HttpWReq.Abort();
        webResponse.Close();
        return Response;
    }

    /// <summary> 
    /// Download a file to the client. 
    /// </summary>
    /// <param name="remoteFilename">File to download</param>
    /// <param name="localFilename">Local path to save the file to</param>
    /// <returns>Number of bytes downloaded</returns>
    public int DownloadFile(string remoteFilename, string localFilename) {
        // Every exception is caught and its message written to the console, so a failed download
        // returns the byte count reached so far, 0 when the request itself failed, instead of
        // throwing.
        int bytesProcessed = 0;
        Stream remoteStream = null;
        Stream localStream = null;
        WebResponse response = null;

        try {

            // Create a request for the specified remote file name
            HttpWebRequest request =
                (HttpWebRequest)WebRequest.Create(remoteFilename);
            // Only Cookie and User-Agent are set here; Referer and Accept are not applied and
            // Set-Cookie from this response is not stored.
            request.Headers.Add("Cookie", Cookies);
            request.UserAgent = m_userAgent;

            if (request != null) {
                // Send the request to the server and retrieve the
                // WebResponse object 
                response = request.GetResponse();
                if (response != null) {
                    // Once the WebResponse object has been retrieved,
                    // get the stream object associated with the response's data
                    remoteStream = response.GetResponseStream();

                    // Create the local file
                    string directory = Path.GetDirectoryName(localFilename);

                    // The target folder is created when missing, so localFilename may point into a
                    // directory that does not exist yet.
                    System.IO.DirectoryInfo di = new DirectoryInfo(directory);

                    if (!di.Exists) {
                        di.Create();
                    }
                    
                    localStream = File.Create(localFilename);

                    // Allocate a 1k buffer
                    byte[] buffer = new byte[1024];
                    // The loop ends with one read that returns 0 and a harmless zero-byte write;
                    // for example a 2500-byte body might read 1024, 1024, 452 and 0, returning
                    // 2500.
                    int bytesRead;

                    // Simple do/while loop to read from stream until
                    // no bytes are returned
                    do {
                        // Read data (up to 1k) from the stream
                        bytesRead = remoteStream.Read(buffer, 0, buffer.Length);

                        // Write the data to the local file
                        localStream.Write(buffer, 0, bytesRead);

                        // Increment total bytes processed
                        bytesProcessed += bytesRead;

                    } while (bytesRead > 0);
                }
            }
        } catch (Exception e) {
            Console.WriteLine(e.Message);

        } finally {
            // Close the response and streams objects here 
            // to make sure they're closed even if an exception
            // is thrown at some point
            if (response != null) response.Close();
            if (remoteStream != null) remoteStream.Close();
            if (localStream != null) localStream.Close();
        }

        // Return total bytes processed to caller.
        return bytesProcessed;
    }

    /// <summary>
    /// Sends the request, stores any cookies from Set-Cookie into m_cookieManager and returns the
    /// body as text; on an exception the message is logged and the result is whatever had been
    /// read, null if the body was not read.
    /// </summary>
    private string GetResponseString(HttpWebRequest req) {
        String responseString = null;

        try {
            HttpWebResponse resp = (HttpWebResponse)req.GetResponse();

            if (!string.IsNullOrEmpty(resp.Headers.Get("Set-Cookie"))) {

                string strCookie = resp.Headers.Get("Set-Cookie");
   
                // Several cookies arrive comma-separated in this header, so it is split on ',' and
                // each piece cut at its first ';' to drop attributes; "a=1; path=/,b=2" stores a=1
                // and b=2, and pieces without '=' are skipped.
                foreach (string c in strCookie.Split(',')) {
                    int index = c.IndexOf(';');
                    string keyValue = index >= 0 ? c.Substring(0, index) : c;
                    if (keyValue.IndexOf('=') < 0) {
                        continue;
                    }
                    // Only the first '=' separates name from value, so "t=x=y" stores name t with
                    // value x=y.
                    string key = keyValue.Substring(0, keyValue.IndexOf('='));
                    string value = keyValue.Substring(keyValue.IndexOf('=') + 1);

                    // Remove before Add keeps one value per name with the newest winning; Add
                    // alone would append a second value under the same name.
                    m_cookieManager.Remove(key);
                    m_cookieManager.Add(key, value);
                }
                
                // Assigning here refreshes the cached string, which the getter otherwise rebuilds
                // only while it is empty.
                Cookies = BuildCookies( m_cookieManager);
                
            }
                

            using (StreamReader str = new StreamReader(resp.GetResponseStream())) {
                responseString = str.ReadToEnd();
            }
            resp.Close();

        } catch (Exception ex) {
            Logger.ErrorLog(ex.Message);
        }

        Logger.DebugLog("Response: " + responseString);

        return responseString;
    }

    // Send data to form page
    private void PostToForm(HttpWebRequest req, NameValueCollection fields) {

        // The form body is the GetPostData string encoded as UTF-8, and ContentLength is the byte
        // count rather than the character count, so multi-byte characters are counted correctly.
        req.ContentType = "application/x-www-form-urlencoded";
        req.Method = "POST";

        byte[] postBytes = Encoding.UTF8.GetBytes(GetPostData(fields));
        req.ContentLength = postBytes.Length;

        using (Stream oStreamWriter = req.GetRequestStream()) {
            oStreamWriter.Write(postBytes, 0, postBytes.Length);
            oStreamWriter.Close();
        }
    }

    /// <summary>
    /// My WebRequest creator, gets a generic HttpWebRequest that can be
    /// used for standard GET requests.
    /// </summary>
    /// <param name="url"></param>
    /// <returns></returns>
    private HttpWebRequest CreateRequest(string url) {

        // Each optional header is set only when its value is non-empty, leaving the HttpWebRequest
        // defaults otherwise; KeepAlive asks for the connection to be reused.
        HttpWebRequest req = WebRequest.Create(url) as HttpWebRequest;
        req.KeepAlive = true;

        if (!String.IsNullOrEmpty(Cookies)) {
            // Reading Cookies here may build the header string from m_cookieManager for the first
            // time.
            req.Headers.Set("Cookie", this.Cookies);
            Logger.DebugLog("Cookies set");
        }

        if (!String.IsNullOrEmpty(m_userAgent)) {
            req.UserAgent = m_userAgent;
            Logger.DebugLog("UserAgent: " + m_userAgent);
        }

        if (!String.IsNullOrEmpty(m_refererURL)) {
            req.Referer = m_refererURL;
            Logger.DebugLog("Referer: " + m_refererURL);
        }

        if (!string.IsNullOrEmpty(m_Accept)) {
            req.Accept = m_Accept;
            Logger.DebugLog("Accept: " + m_Accept);
        }
        return req;
    }


    #region String Helper

    /// <summary>
    /// Joins pairs as key=value with '&amp;' in AllKeys order, appending keys and values exactly as
    /// given; {a:1, b:2} gives "a=1&amp;b=2" and an empty collection gives an empty string.
    /// </summary>
    public string GetPostData(NameValueCollection values) {
        Logger.DebugLog("GetPostData");

        StringBuilder builder = new StringBuilder();

        {
            int i = 0;
            foreach (string key in values.AllKeys) {
                if (i > 0) {
                    builder.Append("&");
                }
                builder.Append(key + "=" + values[key]);
                Logger.DebugLog(key);
                i++;
            }
        }
        return builder.ToString();
    }

    /// <summary>
    /// Same join as GetPostData but with ';' between pairs, giving the Cookie header value, e.g.
    /// "a=1;b=2".
    /// </summary>
    public string BuildCookies(NameValueCollection values) {
        Logger.DebugLog("Build Cookies");

        StringBuilder builder = new StringBuilder();

        {
            int i = 0;
            foreach (string key in values.AllKeys) {
                if (i > 0) {
                    builder.Append(";");
                }
                builder.Append(key + "=" + values[key]);
                Logger.DebugLog(key);
                i++;
            }
        }
        return builder.ToString();
    }
    #endregion
}
