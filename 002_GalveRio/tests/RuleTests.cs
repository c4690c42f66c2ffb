/*
 * Checks the smaller rules the screens' jobs depend on: mapping of start arguments, storing and
 * cancelling settings, wrapping of the slide counter, the folder cache kept between runs, and the
 * checks Send makes before sending. Each test drives forms on the screen thread through the
 * ScreenTest helpers and then compares stored settings, labels, collected messages or the
 * service's users.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using GalveRio;
using sysaDex.Skinning;
using Xunit;

/// <summary>
/// The rules that the screens' jobs rest on.
/// </summary>
public class RuleTests : ScreenTest
{
    [Fact]
    public void MainMapsTheLauncherAndScreenArgumentsAndStartsNormallyOtherwise()
    {
        // Argument matching is case-sensitive, so "inbox" and an empty argument list both give a
        // normal start.
        Assert.Equal(
            new[] { Startup.NewMessage, Startup.Compose, Startup.Inbox, Startup.Normal, Startup.Normal },
            new[] { new[] { "SMSArrived" }, new[] { "Compose" }, new[] { "Inbox" }, new[] { "inbox" }, new string[0] }.Select(Program.StartupOf).ToArray());
    }

    [Fact]
    public void SettingsStoreWhatSaveTakesAndCancelLeavesAllAsItWas()
    {
        // A skin file is added for the skin combo box to list; finally deletes it and restores the
        // default skin so later tests see normal colors.
        string skin = Path.Combine(AppFolder, "Skins", "Night.xml");
        File.WriteAllText(skin, "<configuration><Skin><add key=\"FormBackColor\" value=\"#000000\" /></Skin></configuration>");
        try
        {
            OnScreenThread(delegate
            {
                using (Dialogs dialogs = new Dialogs())
                {
                    using (Settings settings = new Settings())
                    {
                        // Spaces and dashes around the number are removed on save so that it
                        // matches Me, and "/pictures" is stored with a trailing slash.
                        Field<TextBox>(settings, "tbPhone").Text = " 555-123-4567 ";
                        Field<TextBox>(settings, "tbPassword").Text = "picture1";
                        Field<ComboBox>(settings, "cbResolution").SelectedIndex = 1;
                        Field<TextBox>(settings, "tbSaveFolder").Text = "/pictures";
                        Field<CheckBox>(settings, "chkIntercept").Checked = true;
                        Field<ComboBox>(settings, "cbSkin").SelectedItem = "Night";
                        Click(settings, "mnuSave");
                    }
                    // Turning on interception brings the restart notice, which is the only message
                    // from saving.
                    Assert.Equal(new[] { PdaConstants.enableRestart }, dialogs.Messages);
                    // A second Settings form shows the stored folder; its edits are dropped by
                    // Cancel, and no further message appears.
                    using (Settings settings = new Settings())
                    {
                        Assert.Equal("/pictures/", Field<TextBox>(settings, "tbSaveFolder").Text);
                        Field<TextBox>(settings, "tbPhone").Text = "5550000000";
                        Field<CheckBox>(settings, "chkMinimize").Checked = true;
                        Click(settings, "mnuCancel");
                    }
                    Assert.Single(dialogs.Messages);
                }
            });
            // The values hold what the first save took: keeping interception and minimizing are
            // still off, because the second form cancelled.
            Assert.Equal(new object[] { Me, "picture1", 1, "/pictures/", true, false, false, "Night" },
                new object[] { SettingConfig.PhoneNumber, SettingConfig.PicturePassword, SettingConfig.SendResolution, SettingConfig.SavePictureLocation,
                    SettingConfig.EnableIntercept, SettingConfig.EnablePersistIntercept, SettingConfig.MinimizeOnStart, Skin.DefaultSkin });
            Assert.Equal(System.Drawing.Color.FromArgb(0, 0, 0), Skin.FormBackColor);
        }
        finally
        {
            File.Delete(skin);
            Skin.DefaultSkin = "Default";
            Skin.RefreshSkin();
        }
    }

    [Fact]
    public void LeftAndRightWrapAroundThePicturesAndTheCounterFollows()
    {
        SignIn();
        PMMessage message = new PMMessage();
        message.Subject = "Three";
        message.Message = string.Empty;
        // Two pictures and one video make three slides, so the counter's total is 3.
        message.PictureIDs.AddRange(new[] { "p1", "p2" });
        message.VideoIDs.Add("vid1");
        OnScreenThread(delegate
        {
            using (ViewMsg view = new ViewMsg(message, MessageConfig.ConfigType.Inbox))
            {
                view.Show();
                Call(view, "ViewMsg_Activated", new Timer(), EventArgs.Empty);
                Label counter = Field<Label>(view, "lblSlideCount");
                string seen = counter.Text;
                foreach (Keys key in new[] { Keys.Left, Keys.Right, Keys.Right, Keys.Right, Keys.Left })
                {
                    Call(view, "ViewMsg_KeyDown", view, new KeyEventArgs(key));
                    seen += " " + counter.Text;
                }
                // The counter starts at 1 / 3; Left wraps to 3 / 3, Right wraps back to 1 / 3,
                // then reaches 2 / 3 and 3 / 3, and Left returns to 2 / 3.
                Assert.Equal("1 / 3 3 / 3 1 / 3 2 / 3 3 / 3 2 / 3", seen);
            }
        });
    }

    [Fact]
    public void TheFoldersCacheKeepsItsMessagesAndWhatWasReadBetweenRuns()
    {
        SignIn();
        OnScreenThread(delegate
        {
            using (new Dialogs().On<ViewMsg>(delegate (ViewMsg view) { view.Close(); }))
            {
                using (Inbox inbox = new Inbox(true))
                {
                    inbox.Show();
                    Message(inbox, "Birthday video");
                    // Opening a message marks it read, and the cache written at this point keeps
                    // that state.
                    Click(inbox, "mnuOpen");
                }
                // A wrong sign-in keeps the next inbox from downloading, so it can list only what
                // the cache held from the first run.
                SignIn("wrong");
                using (Inbox inbox = new Inbox(false))
                {
                    inbox.Show();
                    Assert.Equal(new[] { "Beach day", "Birthday video", "New car" }, Subjects(inbox));
                    Assert.Equal(new[] { false, true, false }, new[] { "Beach day", "Birthday video", "New car" }.Select(subject => Message(inbox, subject).Read));
                }
            }
        });
        Assert.True(File.Exists(Path.Combine(AppFolder, PdaConstants.CacheInbox)));
    }

    [Fact]
    public void ComposeRefusesToSendWithoutAnAddressAPictureOrASignIn()
    {
        OnScreenThread(delegate
        {
            using (Dialogs dialogs = new Dialogs())
            using (mainFrm compose = new mainFrm())
            {
                compose.Show();
                Click(compose, "mnuSend");
                Field<TextBox>(compose, "tbTo").Text = Me;
                Click(compose, "mnuSend");
                // The text file is rejected and the picture kept, so a single slide is listed.
                Call(compose, "AddPictures", (object)new[] { Path.Combine(Sample, "media", "p1.jpg"), Path.Combine(Sample, "users.txt") });
                Assert.Equal(1, Field<ListBox>(compose, "lbSlides").Items.Count);
                Click(compose, "mnuSend");
                Assert.Equal(4, dialogs.Messages.Count);
                // The first two messages come from the missing address and the missing picture;
                // the last two are the file-type notice and the sign-in notice.
                Assert.Equal(new[] { PdaConstants.invalidFileType, PdaConstants.passwordNotSet }, dialogs.Messages.Skip(2));
            }
        });
        // The Sent folder still holds only its two earlier messages and no album exists, so no
        // send reached the service.
        Assert.Equal(2, Service.Users[Me].Folders["Sent"].Count);
        Assert.Empty(Service.Users[Me].Albums);
    }
}
