/*
 * Tests the library's path helpers, licence key check, settings, cache clearing, logger and HTTP
 * form helpers. xUnit builds a new instance for each test and calls Dispose after it, so each test
 * gets its own RegistrySandbox for the settings. Dispose deletes the key file in the program
 * folder, sets SettingConfig.CheckStatus back to false, sets the log level to NONE and disposes
 * the sandbox, so no test sees another's state.
 */
using System;
using System.Collections.Specialized;
using System.IO;
using Xunit;

public class UtilityTests : IDisposable
{
    private readonly RegistrySandbox settings = new RegistrySandbox();
    /// <summary>
    /// The key file sits in the program folder, under the name PdaConstants.lidFile; the licence
    /// tests write it or expect it to be absent.
    /// </summary>
    private readonly string keyFile = Utility.GetApplicationPath() + PdaConstants.lidFile;

    public void Dispose()
    {
        File.Delete(keyFile);
        SettingConfig.CheckStatus = false;
        Logger.SelectedLogLevel = Logger.LogLevel.NONE;
        settings.Dispose();
    }

    [Fact]
    public void ApplicationPathIsTheProgramsFolderWithASeparator()
    {
        string path = Utility.GetApplicationPath();

        // The result ends in a backslash even where the base directory ends in '/': that slash is
        // trimmed and '\' is appended.
        Assert.Equal(AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/') + "\\", path);
        Assert.True(File.Exists(path + "OpenNETCF.dll"));
        Assert.Equal(path + "sysaDex.exe", Utility.GetApplicationPathEXE());
    }

    [Fact]
    public void LicenceCheckRefusesWithoutAKeyFile()
    {
        SettingConfig.PhoneNumber = "5551234567";

        Assert.False(Utility.AH());
        Assert.False(SettingConfig.CheckStatus);
    }

    [Fact]
    public void LicenceCheckRefusesAndDeletesAKeyThatIsNotTheNumbers()
    {
        SettingConfig.PhoneNumber = "5551234567";
        Lid lid = new Lid();
        // The key wraps the MD5 hash of 5550000000 between two runs of 100 zeros, while
        // PhoneNumber is 5551234567, so the key belongs to another number.
        lid.KEY = new string('0', 100) + MD5Hash.getMd5Hash("5550000000") + new string('0', 100);
        XmlLoadSave.SaveMessage(lid, keyFile);

        Assert.False(Utility.AH());
        // The refused key file is expected to be gone afterwards.
        Assert.False(File.Exists(keyFile));
        Assert.False(SettingConfig.CheckStatus);
    }

    [Fact]
    public void SettingsHaveTheirDefaultsAndTheCheckStatusIsNeverStored()
    {
        Assert.Equal(2, SettingConfig.SendResolution);
        // The default picture folder is cache/org under the base directory, with a trailing "/".
        Assert.Equal(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cache", "org") + "/", SettingConfig.SavePictureLocation);
        Assert.Equal(PdaConstants.loginPage, SettingConfig.InetCheckURL);
        Assert.Equal(string.Empty, SettingConfig.UpdateError);
        Assert.Equal(0, SettingConfig.LogLevel);
        Assert.False(SettingConfig.EnableIntercept);

        // Setting CheckStatus must write nothing, and reading the defaults above must not write
        // either; only SendResolution may appear under the key.
        SettingConfig.CheckStatus = true;
        SettingConfig.SendResolution = 0;
        using (Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(PdaConstants.registryKey))
        {
            Assert.Equal(new[] { "SendResolution" }, key.GetValueNames());
        }
        // The stored 0 is read back in place of the default 2.
        Assert.Equal(0, SettingConfig.SendResolution);
    }

    [Fact]
    public void DeleteAllFilesEmptiesEveryFolderBelowAndKeepsTheFolders()
    {
        string root = Path.Combine(Path.GetTempPath(), "cache-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(Path.Combine(root, "thumbs", "deep"));
        File.WriteAllText(Path.Combine(root, "a.xml"), "");
        File.WriteAllText(Path.Combine(root, "thumbs", "b.jpg"), "");
        File.WriteAllText(Path.Combine(root, "thumbs", "deep", "c.jpg"), "");

        // Files at every depth are removed, but the folders themselves stay.
        Utility.DeleteAllFiles(root);

        Assert.Empty(Directory.GetFiles(root, "*", SearchOption.AllDirectories));
        Assert.True(Directory.Exists(Path.Combine(root, "thumbs", "deep")));
        Directory.Delete(root, true);
        // Running it again on a root that no longer exists must not throw; the test fails if it
        // does.
        Utility.DeleteAllFiles(root);
    }

    [Fact]
    public void FormatPhoneNumberKeepsDigitsOrAnEmailAsItIs()
    {
        // Only the digits of a number are kept, while an email address is returned unchanged.
        Assert.Equal("5551234567", Utility.FormatPhoneNumber("(555) 123-4567"));
        Assert.Equal("bob@mail.example", Utility.FormatPhoneNumber("bob@mail.example"));
    }

    [Fact]
    public void EachLogLevelWritesOnlyItsOwnMessagesAndFineWritesAll()
    {
        string mark = Guid.NewGuid().ToString("N");
        // At level 3 only the error line may reach the log, at level 4 a debug line is written,
        // and at level 9 not even an error line is written.
        Logger.SelectedLogLevel = Logger.getLoglevel(3);
        Logger.StartSession();
        Logger.ErrorLog("error " + mark);
        Logger.DebugLog("debug " + mark);
        Logger.InfoLog("info " + mark);
        Logger.SelectedLogLevel = Logger.getLoglevel(4);
        Logger.DebugLog("fine " + mark);
        Logger.SelectedLogLevel = Logger.getLoglevel(9);
        Logger.ErrorLog("none " + mark);

        // Every file under Logs is read, including those from earlier runs, so the GUID mark tells
        // this run's lines apart.
        string log = string.Join("\n", Array.ConvertAll(Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs")), File.ReadAllText));
        Assert.Contains("Error: error " + mark, log);
        Assert.Contains("Debug: fine " + mark, log);
        Assert.DoesNotContain("debug " + mark, log);
        Assert.DoesNotContain("info " + mark, log);
        Assert.DoesNotContain("none " + mark, log);
    }

    [Fact]
    public void PostDataAndCookiesJoinTheirPairs()
    {
        HttpClient client = new HttpClient();
        NameValueCollection values = new NameValueCollection();
        // An empty collection gives an empty string.
        Assert.Equal(string.Empty, client.GetPostData(values));
        values.Add("login", "5551234567");
        values.Add("password", "a b");

        // Pairs are joined without URL encoding, so the space in "a b" stays: '&' separates the
        // post data and ';' separates the cookies, with no spaces.
        Assert.Equal("login=5551234567&password=a b", client.GetPostData(values));
        Assert.Equal("login=5551234567;password=a b", client.BuildCookies(values));
    }

    [Fact]
    public void StartingAProgramReachesTheDevice()
    {
        // The test expects a non-zero handle back from starting the program.
        Assert.NotEqual(IntPtr.Zero, ProcessHandler.CreateProcess("iexplore.exe", "http://help.example/"));
    }
}
