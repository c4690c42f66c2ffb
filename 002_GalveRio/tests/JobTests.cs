/*
 * Runs whole user jobs across the program's screens on the screen thread given by OnScreenThread.
 * Dialogs gathers the text of each message box into Messages, answers questions with Answer, and
 * passes each form opened of a type registered through On to that callback. Field, Click and Call
 * reach private controls, menu items and handlers by name, so each test works the forms as a user
 * would and then checks the form state, the captured messages and the service's stored users and
 * folders. SignIn sets up stored credentials before the screens need them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GalveRio;
using Microsoft.WindowsMobile.PocketOutlook.MessageInterception;
using syritia.windowsce.forms;
using Xunit;

/// <summary>
/// One test a job of the program's screens, through StartMenu, Inbox, ViewMsg, mainFrm and
/// Settings as Program joins them.
/// </summary>
public class JobTests : ScreenTest
{
    [Fact]
    public void FirstStartAsksForTheSignInAndARestartAsksNoMore()
    {
        // Settings is answered by typing a sign-in and saving. The loop then starts twice, and the
        // "not setup" prompt must appear only on the first start, because the first save lasts
        // into the second.
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs { Answer = "Yes" }.On<Settings>(delegate (Settings settings)
            {
                Field<TextBox>(settings, "tbPhone").Text = "(555) 123-4567";
                Field<TextBox>(settings, "tbPassword").Text = "picture1";
                Click(settings, "mnuSave");
            }))
            {
                for (int start = 0; start < 2; start++)
                {
                    // No arguments gives a normal start, as RuleTests checks for
                    // Program.StartupOf.
                    StartMenu menu = new StartMenu(Program.StartupOf(new string[0]));
                    menu.Show();
                    menu.Close();
                }
                Assert.Single(dialogs.Messages);
                Assert.Contains("is not setup", dialogs.Messages[0]);
            }
        });
        // The number typed with brackets, spaces and a dash is stored in the form that Me holds.
        Assert.Equal(Me, SettingConfig.PhoneNumber);
        Assert.Equal("picture1", SettingConfig.PicturePassword);
    }

    [Fact]
    public void ArgumentsOpenComposeTheInboxAndTheInboxDownloading()
    {
        SignIn();
        List<string> opened = new List<string>();
        OnScreenThread(delegate
        {
            using (new Dialogs()
                .On<mainFrm>(delegate (mainFrm compose) { opened.Add("compose"); compose.Close(); })
                .On<Inbox>(delegate (Inbox inbox) { opened.Add("inbox " + Subjects(inbox).Length); inbox.Close(); }))
            {
                foreach (string argument in new[] { "Compose", "Inbox", "SMSArrived" })
                {
                    // Constructing the menu is enough to open the screen the argument asks for, so
                    // each menu is disposed without being shown.
                    new StartMenu(Program.StartupOf(new[] { argument })).Dispose();
                }
            }
        });
        // "Inbox" opens an inbox with nothing listed, while "SMSArrived" opens one that has
        // already downloaded the three inbox messages.
        Assert.Equal(new[] { "compose", "inbox 0", "inbox 3" }, opened);
    }

    [Fact]
    public void DownloadFillsEachFolderAndSaveAndDeleteChangeThem()
    {
        SignIn();
        // A contact line for the sender's number makes FromName show the contact as last name,
        // comma, first name.
        File.WriteAllText(Path.Combine(Device, "contacts.txt"), "Bob\tSmith\t5559876543\n");
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs())
            using (Inbox inbox = new Inbox(false))
            {
                inbox.Show();
                Click(inbox, "mnuDownload");
                Assert.Equal(new[] { "Beach day", "Birthday video", "New car" }, Subjects(inbox));
                Assert.Equal("Smith, Bob", Message(inbox, "Beach day").FromName);

                // Message selects a message by subject. Save moves one message to Saved and Delete
                // removes another, so the next download leaves a single inbox message.
                Message(inbox, "New car");
                Click(inbox, "mnuSave");
                Message(inbox, "Birthday video");
                Click(inbox, "mnuDelete");
                Click(inbox, "mnuDownload");
                Assert.Equal(new[] { "Beach day" }, Subjects(inbox));

                Field<Button>(inbox, "btnSent").PerformClick();
                Click(inbox, "mnuDownload");
                Assert.Equal(new[] { "Garden", "Kittens" }, Subjects(inbox));
                // Saved lists the kept message before any download, and downloading adds that
                // folder's own message after it.
                Field<Button>(inbox, "btnSaved").PerformClick();
                Assert.Equal(new[] { "New car" }, Subjects(inbox));
                Click(inbox, "mnuDownload");
                Assert.Equal(new[] { "New car", "Snow" }, Subjects(inbox));
                // No message box appears during the whole job.
                Assert.Empty(dialogs.Messages);
            }
        });
    }

    [Fact]
    public void DownloadSaysWhyWithoutOrWithAWrongSignIn()
    {
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs())
            using (Inbox inbox = new Inbox(false))
            {
                inbox.Show();
                // Without a sign-in the download asks for one; with a wrong password it reports
                // failure, and the list stays empty both times.
                Click(inbox, "mnuDownload");
                SignIn("wrong");
                Click(inbox, "mnuDownload");
                Assert.Equal(new[] { PdaConstants.passwordNotSet, PdaConstants.failMsg }, dialogs.Messages);
                Assert.Empty(Subjects(inbox));
            }
        });
    }

    [Fact]
    public void AMessageShowsItsFieldsAndFirstPictureThenOpensSavesAndRepliesToIt()
    {
        SignIn();
        // The message is fetched straight from the service so that the view opens on real data
        // without going through the inbox.
        ElleVia service = new ElleVia(Me, "picture1");
        service.login();
        PMMessage beach = service.InboxMessages().Messages.Cast<PMMessage>().Single(m => m.Subject == "Beach day");
        List<string> replies = new List<string>();
        StringWriter printed = new StringWriter();
        TextWriter console = Console.Out;
        // Console output is captured to check what the reply path prints, and it is restored in
        // finally even if an assertion fails.
        Console.SetOut(printed);
        try
        {
            OnScreenThread(delegate
            {
                using (new Dialogs().On<mainFrm>(delegate (mainFrm compose)
                {
                    replies.Add(Field<TextBox>(compose, "tbTo").Text + " " + Field<TextBox>(compose, "tbSubject").Text);
                    compose.Close();
                }))
                using (ViewMsg view = new ViewMsg(beach, MessageConfig.ConfigType.Inbox))
                {
                    view.Show();
                    // The activation handler is called directly with a Timer as sender, which
                    // fills the labels and loads the first picture.
                    Call(view, "ViewMsg_Activated", new Timer(), EventArgs.Empty);
                    // The counter reads "1 / 2" because the message has two pictures and the first
                    // one is shown.
                    Assert.Equal(new[] { "5559876543", "Beach day", "Two from the beach.", new DateTime(2026, 12, 1).ToShortDateString(), "1 / 2" },
                        new[] { "lblFrom", "lblSubject", "lblMsg", "lblDate", "lblSlideCount" }.Select(label => Field<Label>(view, label).Text));
                    Assert.NotNull(Field<PictureBox>(view, "pbDisplay").Image);

                    // Return saves only the picture on screen; the second file exists only after
                    // menuItem3.
                    Call(view, "ViewMsg_KeyDown", view, new KeyEventArgs(Keys.Return));
                    Assert.True(File.Exists(Saved + "p1.jpg"));
                    Assert.False(File.Exists(Saved + "p2.jpg"));
                    Click(view, "menuItem3");
                    Assert.True(File.Exists(Saved + "p2.jpg"));
                    // Together these two items open exactly one reply, which arrives with the
                    // sender as address and "RE: " before the subject, and they print the sender's
                    // number quoted after "to".
                    Click(view, "menuItem5");
                    Click(view, "menuItem9");
                }
            });
        }
        finally
        {
            Console.SetOut(console);
        }
        Assert.Equal(new[] { "5559876543 RE: Beach day" }, replies);
        Assert.Contains("to \"5559876543\"", printed.ToString());
    }

    [Fact]
    public void TwoCaptionedPicturesAreSentAndDownloadIntoSentAndInbox()
    {
        SignIn();
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs())
            {
                using (mainFrm compose = new mainFrm())
                {
                    compose.Show();
                    Field<TextBox>(compose, "tbTo").Text = Me;
                    // The array is cast to object so that Call passes it as AddPictures' single
                    // argument instead of spreading it into separate arguments.
                    Call(compose, "AddPictures", (object)new[] { Path.Combine(Sample, "media", "p1.jpg"), Path.Combine(Sample, "media", "p2.jpg") });
                    ListBox slides = Field<ListBox>(compose, "lbSlides");
                    // Each selection loads that slide into the caption box, and the typed text
                    // then becomes that slide's caption through TextChanged.
                    slides.SelectedIndex = 0;
                    Field<TextBox>(compose, "tbCaption").Text = "Pier";
                    slides.SelectedIndex = 1;
                    Field<TextBox>(compose, "tbCaption").Text = "Sunset";
                    Click(compose, "mnuSend");
                }
                Assert.Equal(new[] { PdaConstants.successMsg }, dialogs.Messages);
                using (Inbox inbox = new Inbox(true))
                {
                    inbox.Show();
                    // The subject box was never touched, so the mail sent to oneself arrives with
                    // the subject prompt as its subject.
                    Assert.Equal(PdaConstants.m_tbSubjectText, Subjects(inbox)[0]);
                    Field<Button>(inbox, "btnSent").PerformClick();
                    Click(inbox, "mnuDownload");
                    // In the Sent folder the same message carries both pictures.
                    Assert.Equal(2, Message(inbox, PdaConstants.m_tbSubjectText).PictureIDs.Count);
                }
            }
        });
        PictureMailService.Mail received = Service.Users[Me].Folders["Inbox"][0];
        // Captions reach the service in slide order; the memo is empty because the message box
        // still showed its prompt, and no album is left because cleanUp removed it.
        Assert.Equal(new[] { "Pier", "Sunset" }, received.Media.Select(media => media.Caption));
        Assert.Equal(string.Empty, received.Memo);
        Assert.Empty(Service.Users[Me].Albums);
    }

    [Fact]
    public void MainMenuClearsTheCacheOpensItsScreensAndRefusesActivation()
    {
        SignIn();
        // A cached thumbnail is planted so that the clear-cache item can be seen to delete it.
        string thumbnail = Path.Combine(AppFolder, "cache", "thumbs", "p1.jpg");
        Directory.CreateDirectory(Path.GetDirectoryName(thumbnail));
        File.WriteAllText(thumbnail, "");
        List<string> screens = new List<string>();
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs { Answer = "Yes" }
                .On<Settings>(delegate (Settings settings) { screens.Add(settings.Text); Click(settings, "mnuCancel"); })
                .On<About>(delegate (About about) { screens.Add(Field<TextBox>(about, "tbEULA").Text.Substring(0, 30)); Click(about, "mnuOK"); }))
            {
                StartMenu menu = new StartMenu(Startup.Normal);
                menu.Show();
                // The menu items and buttons run in this order, so the collected messages are
                // clear cache, then the gallery's "Coming Soon", then the refused activation.
                Click(menu, "menuItem7");
                Field<Button>(menu, "btnSettings").PerformClick();
                Click(menu, "menuItem3");
                Field<Button>(menu, "btnGallery").PerformClick();
                Click(menu, "mnuCheckAct");
                // A refused activation leaves both activation items still reading "Activate".
                Assert.Equal(new[] { "Activate", "Activate" }, new[] { "mnuCheckAct", "menuItem10" }.Select(item => Field<MenuItem>(menu, item).Text));
                Click(menu, "menuItem12");
                Click(menu, "mnuHelp");
                Field<Button>(menu, "btnExit").PerformClick();
                Assert.False(menu.Visible);
                Assert.Equal(new[] { PdaConstants.clearCacheText, "Coming Soon" }, dialogs.Messages.Take(2));
                Assert.StartsWith("We could not activate", dialogs.Messages[2]);
            }
        });
        Assert.False(File.Exists(thumbnail));
        Assert.Equal(new[] { "Settings", PdaConstants.EULA.Substring(0, 30) }, screens);
    }

    [Fact]
    public void AnInterceptedPictureMailTextBringsTheNotificationAndOtherTextsStay()
    {
        SignIn();
        // With interception on, the started menu watches the device's texts folder, and the files
        // are written only after the menu is shown.
        SettingConfig.EnableIntercept = true;
        string link = Path.Combine(Device, "texts", "link.txt");
        string other = Path.Combine(Device, "texts", "other.txt");
        OnScreenThread(delegate
        {
            StartMenu menu = new StartMenu(Startup.Normal);
            menu.Show();
            File.WriteAllText(other, "5552223333\nLunch at noon?");
            File.WriteAllText(link, "5559876543\nA picture for you: http://pictures.sprintpcs.com/?share=1");
            // The pending notifications are read from a private static field by reflection, and
            // Until waits until one for the picture-mail text appears.
            IDictionary notifications = (IDictionary)typeof(NotificationWithSoftKeys).GetField("m_notifications", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            Until(() => notifications.Values.Cast<NotificationWithSoftKeys>().Any(n => n.Text.StartsWith("5559876543<br/>")));
            menu.Close();
        });
        // The picture-mail text is taken from the folder, while the ordinary text stays.
        Assert.False(File.Exists(link));
        Assert.True(File.Exists(other));
    }

    [Fact]
    public void KeptInterceptionLastsAcrossARestartUntilInterceptOrKeepingIsTurnedOff()
    {
        SignIn();
        List<bool> registered = new List<bool>();
        OnScreenThread(delegate
        {
            for (int start = 0; start < 5; start++)
            {
                // Start 2 turns interception off and start 4 turns keeping off, giving true, true,
                // false, true, false: start 3 registers again once both settings are back on.
                SettingConfig.EnableIntercept = start != 2;
                SettingConfig.EnablePersistIntercept = start != 4;
                // The static interceptor is cleared so that each start builds its own instead of
                // reusing the one from the start before.
                StartMenu.m_smsInterceptor = null;
                StartMenu menu = new StartMenu(Startup.Normal);
                menu.Show();
                menu.Close();
                registered.Add(MessageInterceptor.IsApplicationLauncherEnabled(PdaConstants.persistentIdentifier));
            }
        });
        Assert.Equal(new[] { true, true, false, true, false }, registered);
    }
}
