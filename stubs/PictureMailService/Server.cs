// Stand-in for the picture-mail web service: the pages and calls that ElleVia makes, answered from
// the Store. It listens on a port of this machine; the program reaches it through http_proxy, so
// requests come in proxy form and are told apart by their path. Every page but the sign-in needs
// the session cookie; anything it does not serve (the activation and update checks among them)
// gets 404.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using System.Web;

namespace PictureMailService
{
    public class Server
    {
        private const int PageSize = 5;
        private const string SessionCookie = "PMSESSION";

        private readonly Store store;
        private readonly Dictionary<string, User> sessions = new Dictionary<string, User>();
        private readonly HttpListener listener = new HttpListener();

        public Server(Store store)
        {
            this.store = store;
        }

        public void Start(int port)
        {
            listener.Prefixes.Add("http://*:" + port + "/");
            listener.Start();
            Thread loop = new Thread(Serve);
            loop.IsBackground = true;
            loop.Start();
        }

        public void Stop()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    Answer(context.Request, context.Response);
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine(e);
                    context.Response.StatusCode = 500;
                }
                context.Response.Close();
            }
        }

        private void Answer(HttpListenerRequest request, HttpListenerResponse response)
        {
            string path = Uri.UnescapeDataString(request.Url.AbsolutePath);
            NameValueCollection query = HttpUtility.ParseQueryString(request.Url.Query);
            if (path == "/pda/")
            {
                Page(response, "<html><body><form method=\"post\" action=\"/authenticate.jsp\">\n" +
                    "<input type=\"hidden\" name=\"loginType\" value=\"pda\">\n" +
                    "<input type=\"hidden\" name=\"returnPage\" value=\"/pda/album/index.do\">\n" +
                    "Phone number <input type=\"text\" name=\"login\"> Password <input type=\"password\" name=\"password\">\n" +
                    "</form></body></html>");
                return;
            }
            if (path == "/authenticate.jsp")
            {
                SignIn(Form(request), response);
                return;
            }
            if (!IsServed(path))
            {
                response.StatusCode = 404;
                return;
            }
            User user = SignedIn(request);
            if (user == null)
            {
                response.Redirect("/pda/");
                return;
            }
            if (path == "/messagestore/messages.do")
            {
                MessageList(response, user, query);
            }
            else if (path == "/view_mail/view_mail.do")
            {
                MessagePage(response, user, query);
            }
            else if (path.StartsWith("/mmps/"))
            {
                MediaFile(response, path.Substring(path.LastIndexOf('/') + 1), query);
            }
            else if (path.StartsWith("/messagestore/") && path.EndsWith("SaveMessage.do"))
            {
                Mail mail = Take(user, query["folderFullName"], query["externalMessageId"]);
                if (mail != null)
                {
                    user.Folders[FolderOf(query["targetFolderFullName"])].Insert(0, mail);
                }
                Page(response, "<html><body>Message saved.</body></html>");
            }
            else if (path.StartsWith("/messagestore/") && path.EndsWith("DeleteMessage.do"))
            {
                Take(user, query["folderFullName"], query["externalMessageId"]);
                Page(response, "<html><body>Message deleted.</body></html>");
            }
            else
            {
                AlbumCall(request, response, user, path, query);
            }
        }

        private static bool IsServed(string path)
        {
            foreach (string served in new[] { "/messagestore/messages.do", "/view_mail/view_mail.do", "/pda/album/index.do", "/pda/album/create.do",
                "/pda/album/createmodify.do", "/pda/album/deletemodify.do", "/upload/standard.do", "/ajax/media/standardUploadAtion.do",
                "/pda/photo/details.do", "/ajax/composer/share.do" })
            {
                if (path == served)
                {
                    return true;
                }
            }
            return path.StartsWith("/mmps/") || (path.StartsWith("/messagestore/") && (path.EndsWith("SaveMessage.do") || path.EndsWith("DeleteMessage.do")));
        }

        private void SignIn(NameValueCollection form, HttpListenerResponse response)
        {
            User user = store.FindUser(form["login"]);
            if (user == null || user.Password != form["password"])
            {
                Page(response, "<html><body>Sign-in failed: the phone number or password is not right.</body></html>");
                return;
            }
            string session = Guid.NewGuid().ToString("N");
            sessions[session] = user;
            response.AddHeader("Set-Cookie", SessionCookie + "=" + session + "; path=/");
            Page(response, "<html><body>Welcome. <a href=\"/pda/album/index.do\">Your albums</a></body></html>");
        }

        private User SignedIn(HttpListenerRequest request)
        {
            string cookies = request.Headers["Cookie"] ?? string.Empty;
            foreach (string cookie in cookies.Split(';'))
            {
                string[] pair = cookie.Trim().Split(new[] { '=' }, 2);
                User user;
                if (pair.Length == 2 && pair[0] == SessionCookie && sessions.TryGetValue(pair[1], out user))
                {
                    return user;
                }
            }
            return null;
        }

        /// <summary>
        /// The service's folder behind a folder name of its URLs: "/Inbox", "/Sent" or
        /// "/Personal Folder".
        /// </summary>
        private static string FolderOf(string fullName)
        {
            return fullName == "/Personal Folder" ? "Saved" : (fullName ?? "/Inbox").TrimStart('/');
        }

        /// <summary>
        /// The folder's name in the media paths of its pages.
        /// </summary>
        private static string MediaPathOf(string folder)
        {
            return folder == "Saved" ? "Personal%20Folder" : folder;
        }

        private static Mail Take(User user, string fullName, string id)
        {
            List<Mail> folder = user.Folders[FolderOf(fullName)];
            Mail mail = folder.Find(delegate(Mail m) { return m.Id == id; });
            folder.Remove(mail);
            return mail;
        }

        private void MessageList(HttpListenerResponse response, User user, NameValueCollection query)
        {
            string fullName = query["folderFullName"];
            List<Mail> folder = user.Folders[FolderOf(fullName)];
            int page = Math.Max(1, int.Parse(query["page"] ?? "1"));
            StringBuilder html = new StringBuilder("<html><body>\n<h1>" + HttpUtility.HtmlEncode(fullName) + "</h1>\n");
            for (int i = (page - 1) * PageSize; i < Math.Min(folder.Count, page * PageSize); i++)
            {
                html.Append("<a href=\"/view_mail/view_mail.do?folderFullName=" + HttpUtility.UrlEncode(fullName) + "&externalMessageId=" + folder[i].Id +
                    "&page=1\">" + HttpUtility.HtmlEncode(folder[i].Subject) + "</a><br>\n");
            }
            if (folder.Count > page * PageSize)
            {
                html.Append("<a href=\"/messagestore/messages.do?folderFullName=" + fullName.Replace(" ", "%20") + "&page=" + (page + 1) + "\">Next</a>\n");
            }
            Page(response, html.Append("</body></html>").ToString());
        }

        private void MessagePage(HttpListenerResponse response, User user, NameValueCollection query)
        {
            string folder = FolderOf(query["folderFullName"]);
            Mail mail = user.Folders[folder].Find(delegate(Mail m) { return m.Id == query["externalMessageId"]; });
            if (mail == null)
            {
                response.StatusCode = 404;
                return;
            }
            StringBuilder html = new StringBuilder("<html><body>\n");
            html.Append("<h2 class=\"viewMailSubjecth2\">" + HttpUtility.HtmlEncode(mail.Subject) + "</h2>\n");
            html.Append("<a href=\"javascript:location='/compose.do?fromAddress='+escape('" + HttpUtility.HtmlEncode(mail.Address).Replace("'", "&#39;") + "')\">Reply</a>\n");
            html.Append("Rec'd&nbsp;" + HttpUtility.HtmlEncode(mail.Date) + "\n");
            html.Append("<pre class=\"viewMailPlainTextMemo\">" + HttpUtility.HtmlEncode(mail.Memo) + "</pre>\n<script>\n");
            foreach (Media media in mail.Media)
            {
                html.Append("slideshowMedia('" + (media.IsVideo ? "VIDEO" : "IMAGE") + "','/mmps/" + MediaPathOf(folder) + "/" + media.Id + "?limitsize=220','" +
                    HttpUtility.HtmlEncode(media.Caption).Replace("'", "&#39;") + "');\n");
            }
            Page(response, html.Append("</script>\n</body></html>").ToString());
        }

        /// <summary>
        /// A picture, or a video's still, scaled down to fit the limitsize asked ("35,35" or
        /// "220"); a video itself where the original is asked for.
        /// </summary>
        private void MediaFile(HttpListenerResponse response, string id, NameValueCollection query)
        {
            if (query["iconifyVideo"] == "false")
            {
                byte[] video;
                if (!store.Videos.TryGetValue(id, out video))
                {
                    response.StatusCode = 404;
                    return;
                }
                Send(response, "video/3gpp", video);
                return;
            }
            byte[] picture;
            if (!store.Pictures.TryGetValue(id, out picture))
            {
                response.StatusCode = 404;
                return;
            }
            string[] limit = (query["limitsize"] ?? "3300").Split(',');
            int width = int.Parse(limit[0]);
            int height = limit.Length > 1 ? int.Parse(limit[1]) : width;
            using (Bitmap source = new Bitmap(new MemoryStream(picture)))
            {
                if (source.Width <= width && source.Height <= height)
                {
                    Send(response, "image/jpeg", picture);
                    return;
                }
                double factor = Math.Min((double)width / source.Width, (double)height / source.Height);
                using (Bitmap scaled = new Bitmap(Math.Max(1, (int)(source.Width * factor)), Math.Max(1, (int)(source.Height * factor))))
                {
                    using (Graphics g = Graphics.FromImage(scaled))
                    {
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                        g.DrawImage(source, 0, 0, scaled.Width, scaled.Height);
                    }
                    MemoryStream jpeg = new MemoryStream();
                    scaled.Save(jpeg, ImageFormat.Jpeg);
                    Send(response, "image/jpeg", jpeg.ToArray());
                }
            }
        }

        private void AlbumCall(HttpListenerRequest request, HttpListenerResponse response, User user, string path, NameValueCollection query)
        {
            Album album = user.Albums.Find(delegate(Album a) { return a.Id == query["containerID"]; });
            if (path == "/pda/album/index.do")
            {
                StringBuilder html = new StringBuilder("<html><body>\n<h1>Albums</h1>\n");
                foreach (Album a in user.Albums)
                {
                    html.Append(HttpUtility.HtmlEncode(a.Title) + " (<A HREF=\"/pda/album/edit.do?containerID=" + a.Id + "&page=\">edit</A>)<br>\n");
                }
                Page(response, html.Append("<a href=\"/pda/album/create.do?clicksource=&page=\">New album</a>\n</body></html>").ToString());
            }
            else if (path == "/pda/album/create.do")
            {
                Page(response, "<html><body><form method=\"post\" action=\"/pda/album/createmodify.do\">\n" +
                    "<input type=\"hidden\" name=\"containerType\" value=\"ALBUM\">\n" +
                    "Title <input type=\"text\" name=\"title\">\n</form></body></html>");
            }
            else if (path == "/pda/album/createmodify.do")
            {
                Album created = new Album();
                created.Id = Store.NewId();
                created.Title = Form(request)["title"];
                user.Albums.Add(created);
                Page(response, "<html><body>Album created. <a href=\"/pda/album/index.do\">Albums</a></body></html>");
            }
            else if (path == "/pda/album/deletemodify.do")
            {
                user.Albums.Remove(album);
                Page(response, "<html><body>Album deleted.</body></html>");
            }
            else if (path == "/upload/standard.do")
            {
                Page(response, "<html><body><form method=\"post\" enctype=\"multipart/form-data\" action=\"/ajax/media/standardUploadAtion.do\">\n" +
                    "<input type=\"hidden\" name=\"uploadToken\" value=\"" + Store.NewId() + "\">\n" +
                    "<input type=\"hidden\" name=\"containerID\" value=\"\">\n" +
                    "<input type=\"file\" name=\"image0\">\n</form></body></html>");
            }
            else if (path == "/ajax/media/standardUploadAtion.do")
            {
                Upload(request, response, user);
            }
            else if (path == "/pda/photo/details.do")
            {
                StringBuilder html = new StringBuilder("<html><body>\n");
                foreach (Element element in album == null ? new List<Element>() : album.Elements)
                {
                    html.Append("<img src=\"/pda/photo/thumb.do?elementid=" + element.Id + "&containerID=" + album.Id + "\" alt=\"" + HttpUtility.HtmlEncode(element.FileName) + "\"><br>\n");
                }
                Page(response, html.Append("</body></html>").ToString());
            }
            else
            {
                Share(Form(request), response, user);
            }
        }

        /// <summary>
        /// The multipart upload: a delimiter line before each part, a CRLF after each, and the
        /// closing delimiter at the end; a body without it is refused as incomplete.
        /// </summary>
        private void Upload(HttpListenerRequest request, HttpListenerResponse response, User user)
        {
            byte[] body = ReadAll(request.InputStream);
            string boundary = request.ContentType.Substring(request.ContentType.IndexOf("boundary=") + "boundary=".Length);
            byte[] delimiter = Encoding.ASCII.GetBytes("--" + boundary + "\r\n");
            int close = IndexOf(body, Encoding.ASCII.GetBytes("\r\n--" + boundary + "--"), 0);
            if (close < 0)
            {
                response.StatusCode = 400;
                return;
            }
            List<int> starts = new List<int>();
            for (int i = IndexOf(body, delimiter, 0); i >= 0; i = IndexOf(body, delimiter, i + delimiter.Length))
            {
                starts.Add(i + delimiter.Length);
            }
            string containerId = null;
            List<Element> files = new List<Element>();
            for (int p = 0; p < starts.Count; p++)
            {
                int end = p + 1 < starts.Count ? starts[p + 1] - delimiter.Length - 2 : close;
                int headerEnd = IndexOf(body, Encoding.ASCII.GetBytes("\r\n\r\n"), starts[p]);
                if (headerEnd < 0 || headerEnd > end)
                {
                    continue;
                }
                string headers = Encoding.UTF8.GetString(body, starts[p], headerEnd - starts[p]);
                byte[] content = new byte[Math.Max(0, end - headerEnd - 4)];
                Array.Copy(body, headerEnd + 4, content, 0, content.Length);
                string fileName = Attribute(headers, "filename");
                if (fileName != null)
                {
                    Element element = new Element();
                    element.Id = Store.NewId();
                    element.FileName = fileName;
                    element.Data = content;
                    files.Add(element);
                }
                else if (Attribute(headers, "name") == "containerID")
                {
                    containerId = Encoding.UTF8.GetString(content);
                }
            }
            Album album = user.Albums.Find(delegate(Album a) { return a.Id == containerId; });
            if (album == null)
            {
                response.StatusCode = 404;
                return;
            }
            album.Elements.AddRange(files);
            Page(response, "<html><body>" + files.Count + " files uploaded.</body></html>");
        }

        /// <summary>
        /// Delivers the composed message with the album's pictures and their captions: into the
        /// sender's Sent folder and, where the address is a known user's number, into that user's
        /// Inbox.
        /// </summary>
        private void Share(NameValueCollection form, HttpListenerResponse response, User user)
        {
            Mail sent = new Mail();
            sent.Id = Store.NewId();
            sent.Address = form["toAddress"];
            sent.Subject = form["subject"];
            sent.Memo = form["tMemo"];
            sent.Date = DateTime.Now.ToString("yyyy-MM-dd HH:mm");
            for (int i = 1; form["elementID" + i] != null; i++)
            {
                foreach (Album album in user.Albums)
                {
                    Element element = album.Elements.Find(delegate(Element e) { return e.Id == form["elementID" + i]; });
                    if (element != null)
                    {
                        Media media = new Media();
                        media.Id = Store.NewId();
                        media.Caption = form["message" + i] ?? string.Empty;
                        store.Pictures[media.Id] = element.Data;
                        sent.Media.Add(media);
                    }
                }
            }
            user.Folders["Sent"].Insert(0, sent);
            User recipient = store.FindUser(sent.Address);
            if (recipient != null)
            {
                Mail received = new Mail();
                received.Id = Store.NewId();
                received.Address = user.Number;
                received.Subject = sent.Subject;
                received.Memo = sent.Memo;
                received.Date = sent.Date;
                received.Media = sent.Media;
                recipient.Folders["Inbox"].Insert(0, received);
            }
            Page(response, "<html><body>Your message is sending.</body></html>");
        }

        private static string Attribute(string headers, string name)
        {
            string mark = " " + name + "=\"";
            int start = headers.IndexOf(mark);
            if (start < 0)
            {
                return null;
            }
            start += mark.Length;
            return headers.Substring(start, headers.IndexOf('"', start) - start);
        }

        private static int IndexOf(byte[] data, byte[] part, int from)
        {
            for (int i = from; i <= data.Length - part.Length; i++)
            {
                int j = 0;
                while (j < part.Length && data[i + j] == part[j])
                {
                    j++;
                }
                if (j == part.Length)
                {
                    return i;
                }
            }
            return -1;
        }

        private static byte[] ReadAll(Stream stream)
        {
            MemoryStream copy = new MemoryStream();
            stream.CopyTo(copy);
            return copy.ToArray();
        }

        /// <summary>
        /// A posted form: HttpClient joins its pairs with '&amp;' as they are, so each value is
        /// URL-decoded once.
        /// </summary>
        private static NameValueCollection Form(HttpListenerRequest request)
        {
            using (StreamReader reader = new StreamReader(request.InputStream, Encoding.UTF8))
            {
                return HttpUtility.ParseQueryString(reader.ReadToEnd());
            }
        }

        private static void Page(HttpListenerResponse response, string html)
        {
            Send(response, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(html));
        }

        private static void Send(HttpListenerResponse response, string contentType, byte[] data)
        {
            response.ContentType = contentType;
            response.ContentLength64 = data.Length;
            response.OutputStream.Write(data, 0, data.Length);
        }
    }
}
