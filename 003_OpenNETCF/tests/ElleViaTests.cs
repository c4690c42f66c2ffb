/*
 * Each test gets a new instance, so the constructor builds a full mailbox anew. It writes two
 * accounts, six numbered inbox messages with their pictures, one message with two pictures and a
 * video, one sent message and one saved message. It also empties the shared cache folder and
 * points SavePictureLocation at a fresh folder. Tests then call ElleVia's public steps in the
 * order the client itself uses them, and they check the results on disk, in the listed messages
 * and in raw pages. Dispose stops the server, clears the proxy, restores the settings key and
 * deletes the folders.
 */
using System;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using PictureMailService;
using Xunit;

/// <summary>
/// ElleVia's jobs against the web-service stand-in, started on a free loopback port with data that
/// each test makes, and named as the proxy as the start command names it.
/// </summary>
public class ElleViaTests : IDisposable
{
    /// <summary>
    /// The two account numbers written to users.txt, with passwords secret and other.
    /// </summary>
    private const string Me = "5551234567";
    private const string Friend = "5559876543";
    /// <summary>
    /// A unique folder per instance, so no test sees another's mail or media.
    /// </summary>
    private readonly string data = Path.Combine(Path.GetTempPath(), "service-" + Guid.NewGuid().ToString("N"));
    /// <summary>
    /// Ends in a slash because the tests build file paths by plain concatenation, such as saved +
    /// "p1.jpg".
    /// </summary>
    private readonly string saved = Path.Combine(Path.GetTempPath(), "saved-" + Guid.NewGuid().ToString("N")) + "/";
    /// <summary>
    /// Shared by all tests in the base directory. It is emptied below so thumbnail checks see only
    /// files made by this test.
    /// </summary>
    private readonly string cache = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cache");
    /// <summary>
    /// Created with the instance, so the settings key starts empty here and is put back in Dispose.
    /// </summary>
    private readonly RegistrySandbox settings = new RegistrySandbox();
    private readonly Server server;

    public ElleViaTests()
    {
        Directory.CreateDirectory(Path.Combine(data, "media"));
        // One account per line: the number, a tab, then the password.
        File.WriteAllText(Path.Combine(data, "users.txt"), Me + "\tsecret\n" + Friend + "\tother\n");
        // Makes m1 to m6, each pointing to its own 400x300 picture p1 to p6. With m0 this gives
        // seven inbox messages.
        for (int i = 1; i <= 6; i++)
        {
            Mail(Me, "Inbox", "m" + i, "Subject: Note " + i + "\nFrom: 555000000" + i + "\nDate: 2026-12-0" + i + " 10:00\nPicture: p" + i + "\n\nMemo " + i);
            Picture("p" + i, 400, 300);
        }
        // m0 has an ampersand and apostrophe in its subject, a display name with an
        // angle-bracketed address, text after each picture id, and a video. The inbox test expects
        // only the bare ids p1 and p2.
        Mail(Me, "Inbox", "m0", "Subject: Tom & Jerry's\nFrom: Tom <tom@mail.example>\nDate: 2026-12-09 08:30\nPicture: p1 one\nPicture: p2 two\nVideo: v1\n\nFirst line");
        Mail(Me, "Sent", "s1", "Subject: To a friend\nFrom: " + Friend + "\nDate: 2026-11-01 09:00\nPicture: p3\n\nHello");
        Mail(Me, "Saved", "k1", "Subject: Kept\nFrom: " + Friend + "\nDate: 2026-11-02 09:00\nVideo: v1\n\nKept it");
        // v1 gets a 300x400 jpg for its thumbnails and a separate 3gp file, which the original
        // download is compared against.
        Picture("v1", 300, 400);
        File.WriteAllBytes(Path.Combine(data, "media", "v1.3gp"), new byte[] { 0, 0, 0, 20, 102, 116, 121, 112 });
        if (Directory.Exists(cache))
        {
            Directory.Delete(cache, true);
        }
        SettingConfig.SavePictureLocation = saved;

        // Binding to port 0 lets the system choose a free port. The probe is stopped so the server
        // can bind that port.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        server = new Server(Store.Load(data));
        server.Start(port);
        // Every WebRequest now goes through the local server, so the client's own URLs reach it
        // unchanged.
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
    }

    public void Dispose()
    {
        server.Stop();
        WebRequest.DefaultWebProxy = null;
        settings.Dispose();
        Directory.Delete(data, true);
        // The saved folder exists only if a test downloaded an original.
        if (Directory.Exists(saved))
        {
            Directory.Delete(saved, true);
        }
    }

    private void Mail(string user, string folder, string id, string text)
    {
        Directory.CreateDirectory(Path.Combine(data, user, folder));
        File.WriteAllText(Path.Combine(data, user, folder, id + ".txt"), text);
    }

    private static void Save(string file, int width, int height)
    {
        using (Bitmap picture = new Bitmap(width, height))
        {
            using (Graphics g = Graphics.FromImage(picture))
            {
                g.Clear(Color.SeaGreen);
            }
            picture.Save(file, ImageFormat.Jpeg);
        }
    }

    private void Picture(string id, int width, int height)
    {
        Save(Path.Combine(data, "media", id + ".jpg"), width, height);
    }

    private static Size SizeOf(string file)
    {
        using (Bitmap picture = new Bitmap(file))
        {
            return picture.Size;
        }
    }

    /// <summary>
    /// login returns an empty string on success; a wrong password gives PdaConstants.failMsg.
    /// </summary>
    private static ElleVia SignedIn(string number, string password)
    {
        ElleVia service = new ElleVia(number, password);
        Assert.Equal(string.Empty, service.login());
        return service;
    }

    /// <summary>
    /// Single throws unless exactly one message has that subject.
    /// </summary>
    private static PMMessage Find(PMMessageCollection messages, string subject)
    {
        return messages.Messages.Cast<PMMessage>().Single(m => m.Subject == subject);
    }

    [Fact]
    public void LoginTakesTheRightPasswordAndRefusesAWrongOne()
    {
        SignedIn(Me, "secret");
        Assert.Equal(PdaConstants.failMsg, new ElleVia(Me, "wrong").login());
    }

    [Fact]
    public void InboxFollowsNextOverTwoPagesParsesEachMessageAndCachesTheFirstThumbnail()
    {
        PMMessageCollection inbox = SignedIn(Me, "secret").InboxMessages();

        // Seven is the six numbered messages plus m0.
        Assert.Equal(7, inbox.Messages.Count);
        PMMessage message = Find(inbox, "Tom & Jerry's");
        Assert.Equal("Tom <tom@mail.example>", message.From);
        Assert.Equal("First line", message.Message);
        Assert.Equal("2026-12-09 08:30", message.RecvDate);
        // Compared as object arrays because PictureIDs and VideoIDs are ArrayLists.
        Assert.Equal(new object[] { "p1", "p2" }, message.PictureIDs.ToArray());
        Assert.Equal(new object[] { "v1" }, message.VideoIDs.ToArray());
        Size thumbnail = SizeOf(Path.Combine(cache, "thumbs", "p1.jpg"));
        // The small thumbnail must fit within 35x35 and must not be empty.
        Assert.True(thumbnail.Width <= 35 && thumbnail.Height <= 35 && thumbnail.Width > 0);
    }

    [Fact]
    public void SentAndSavedListTheirOwnFolders()
    {
        ElleVia service = SignedIn(Me, "secret");

        PMMessage sent = (PMMessage)service.SentMessages().Messages.Cast<PMMessage>().Single();
        PMMessage kept = (PMMessage)service.SavedMessages().Messages.Cast<PMMessage>().Single();

        Assert.Equal(new[] { "To a friend", Friend, "p3" }, new[] { sent.Subject, sent.From, (string)sent.PictureIDs[0] });
        Assert.Equal(new[] { "Kept", "v1" }, new[] { kept.Subject, (string)kept.VideoIDs[0] });
        // The saved message has only the video, so this thumbnail can come only from v1.
        Assert.True(File.Exists(Path.Combine(cache, "thumbs", "v1.jpg")));
    }

    [Fact]
    public void MediumThumbnailsAndOriginalsOfAPictureAndAVideo()
    {
        ElleVia service = SignedIn(Me, "secret");

        service.DownloadMediumThumbnail("p1", MessageConfig.MediaType.Image, MessageConfig.ConfigType.Inbox);
        service.DownloadMediumThumbnail("v1", MessageConfig.MediaType.Video, MessageConfig.ConfigType.Inbox);
        service.DownloadOriginal("p1", MessageConfig.MediaType.Image, MessageConfig.ConfigType.Inbox);
        service.DownloadOriginal("v1", MessageConfig.MediaType.Video, MessageConfig.ConfigType.Saved);

        // A 400x300 picture fitted to 220 wide scales by 0.55 and becomes 220x165. The 300x400
        // video frame fits the same box as 165x220.
        Assert.Equal(new Size(220, 165), SizeOf(Path.Combine(cache, "medium", "p1.jpg")));
        Assert.Equal(new Size(165, 220), SizeOf(Path.Combine(cache, "medium", "v1.jpg")));
        // Originals are copied byte for byte into SavePictureLocation. The video is fetched with
        // the Saved folder type.
        Assert.Equal(File.ReadAllBytes(Path.Combine(data, "media", "p1.jpg")), File.ReadAllBytes(saved + "p1.jpg"));
        Assert.Equal(File.ReadAllBytes(Path.Combine(data, "media", "v1.3gp")), File.ReadAllBytes(saved + "v1.3gp"));
    }

    [Fact]
    public void SaveMovesAMessageToSavedAndDeleteRemovesOne()
    {
        ElleVia service = SignedIn(Me, "secret");

        service.SaveMessage("m3", MessageConfig.ConfigType.Inbox);
        service.DeleteMessage("m4", MessageConfig.ConfigType.Inbox);

        string[] inbox = service.InboxMessages().Messages.Cast<PMMessage>().Select(m => m.MessageID).ToArray();
        Assert.DoesNotContain("m3", inbox);
        Assert.DoesNotContain("m4", inbox);
        // Seven messages, less m3 (moved) and m4 (deleted), leaves five.
        Assert.Equal(5, inbox.Length);
        Assert.Contains("Note 3", service.SavedMessages().Messages.Cast<PMMessage>().Select(m => m.Subject));
    }

    [Fact]
    public void SendingUploadsScaledSlidesAndDeliversThemWithCaptionsThenDropsTheAlbum()
    {
        Directory.CreateDirectory("/Temp");
        string first = Path.Combine(data, "first.png");
        string second = Path.Combine(data, "second.jpg");
        Save(first, 800, 600);
        Save(second, 640, 480);
        MMSMessage mms = new MMSMessage();
        mms.ToAddress = Friend;
        mms.Subject = "Two & more";
        mms.Message = "See these";
        foreach (string[] slide in new[] { new[] { first, "first caption" }, new[] { second, "second caption" } })
        {
            Slide s = new Slide();
            s.FilePath = slide[0];
            s.Caption = slide[1];
            mms.Slides.Add(s);
        }
        // The check at 588 expects this setting to produce 320x240 uploads from the 800x600 slide.
        SettingConfig.SendResolution = 1;
        ElleVia service = new ElleVia(Me, "secret", mms);

        Assert.Equal(string.Empty, service.login());
        // preCleanup reports albumNotCreatedMsg while no album exists. Seeing it again after
        // cleanUp shows the album was dropped.
        Assert.Equal(PdaConstants.albumNotCreatedMsg, service.preCleanup());
        Assert.Equal(string.Empty, service.setupAlbum());
        // The order login, setupAlbum, uploadSend, sendMsg is the order the album must be built
        // and sent in.
        Assert.Equal(string.Empty, service.uploadSend());
        Assert.Equal(string.Empty, service.sendMsg());
        service.cleanUp();

        Assert.Equal(PdaConstants.albumNotCreatedMsg, service.preCleanup());
        // The user's own slide files stay on disk, even though scaled copies were uploaded.
        Assert.True(File.Exists(first) && File.Exists(second));
        PMMessage sent = Find(service.SentMessages(), "Two & more");
        Assert.Equal(Friend, sent.From);
        Assert.Equal("See these", sent.Message);
        Assert.Equal(2, sent.PictureIDs.Count);
        service.DownloadOriginal((string)sent.PictureIDs[0], MessageConfig.MediaType.Image, MessageConfig.ConfigType.Sent);
        Assert.Equal(new Size(320, 240), SizeOf(saved + sent.PictureIDs[0] + ".jpg"));

        PMMessage received = Find(SignedIn(Friend, "other").InboxMessages(), "Two & more");
        Assert.Equal(Me, received.From);
        // A raw session: fetching the login page and then posting credentials leaves the client
        // holding the session cookie for the details page.
        HttpClient client = new HttpClient();
        client.DownloadData(PdaConstants.loginPage);
        NameValueCollection login = new NameValueCollection();
        login.Add("login", Friend);
        login.Add("password", "other");
        client.UploadValues(PdaConstants.authUrl, login);
        string page = client.DownloadData(string.Format(new InboxConfig().MessageDetails, received.MessageID));
        // Both captions appear, and in slide order.
        Assert.True(page.IndexOf("first caption") < page.IndexOf("second caption") && page.Contains("first caption"));
    }

    [Fact]
    public void SendingSaysSoWhenTheConnectionDropsAfterTheAlbumIsSetUp()
    {
        MMSMessage mms = new MMSMessage();
        mms.ToAddress = Friend;
        Slide slide = new Slide();
        slide.FilePath = Path.Combine(data, "media", "p1.jpg");
        mms.Slides.Add(slide);
        ElleVia service = new ElleVia(Me, "secret", mms);
        Assert.Equal(string.Empty, service.login());
        Assert.Equal(string.Empty, service.setupAlbum());

        // The album is already set up when the server stops, so only sendMsg meets the dropped
        // connection. It must report an error text instead of returning success.
        server.Stop();

        Assert.NotEqual(string.Empty, service.sendMsg());
    }

    [Fact]
    public void UploadKeepsTheUsersPictureWhenItCannotBeScaled()
    {
        string broken = Path.Combine(data, "broken.jpg");
        File.WriteAllText(broken, "not a picture");
        NameValueCollection files = new NameValueCollection();
        files.Add("image0", broken);

        // Scaling is requested for a file that is not a picture, and the file must still exist
        // afterwards.
        new HttpClient().UploadImages(PdaConstants.uploadFiles, files, new NameValueCollection(), true, 320, 240, ImageFormat.Jpeg);

        Assert.True(File.Exists(broken));
    }

    [Fact]
    public void CookiesFromSetCookieAreKeptAndANewOneReplacesTheOld()
    {
        HttpClient client = new HttpClient();
        string list = new InboxConfig().MessageList;
        // One client signs in as each user in turn. Only the first user's list contains m1, so the
        // second login's cookie must have replaced the first.
        foreach (string[] user in new[] { new[] { Me, "secret", "m1" }, new[] { Friend, "other", "m1" } })
        {
            NameValueCollection login = new NameValueCollection();
            login.Add("login", user[0]);
            login.Add("password", user[1]);
            client.UploadValues(PdaConstants.authUrl, login);
            Assert.Equal(user[0] == Me, client.DownloadData(list).Contains("externalMessageId=m1&"));
            // The list page must not come back as the login form, which shows the cookie still
            // signs the client in.
            Assert.DoesNotContain("name=\"password\"", client.DownloadData(list));
        }
    }
}
