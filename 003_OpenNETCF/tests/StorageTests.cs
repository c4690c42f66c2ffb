/*
 * Saves message lists, an outgoing message and a licence record through XmlLoadSave, loads them
 * back, and checks PMMessage's derived values. The assembly attribute turns off parallel running
 * for every test class. This matters because other classes share the settings key, the cache
 * folder and the default proxy.
 */
using System;
using System.Collections;
using System.IO;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class StorageTests : IDisposable
{
    /// <summary>
    /// Not created here, so the first round trip shows that saving makes the folder.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), "opennetcf-" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        if (Directory.Exists(folder))
        {
            Directory.Delete(folder, true);
        }
    }

    private static PMMessage Message(string id, params string[] pictures)
    {
        PMMessage message = new PMMessage();
        message.MessageID = id;
        message.PictureIDs = new ArrayList(pictures);
        return message;
    }

    [Fact]
    public void MessageListRoundTripsThroughItsFileInANewFolder()
    {
        PMMessageCollection messages = new PMMessageCollection();
        PMMessage first = Message("m1", "p1", "p2");
        first.Subject = "Beach";
        first.From = "5551234567";
        first.Read = true;
        first.VideoIDs.Add("v1");
        messages.Messages.Add(first);
        messages.Messages.Add(Message("m2"));
        string file = Path.Combine(folder, "inbox.xml");

        XmlLoadSave.SaveMessage(messages, file);
        PMMessageCollection loaded = XmlLoadSave.LoadPMMessage(file);

        Assert.Equal(2, loaded.Messages.Count);
        PMMessage back = (PMMessage)loaded.Messages[0];
        Assert.Equal(new object[] { "m1", "Beach", "5551234567", true }, new object[] { back.MessageID, back.Subject, back.From, back.Read });
        Assert.Equal(new ArrayList { "p1", "p2" }, back.PictureIDs);
        Assert.Equal(new ArrayList { "v1" }, back.VideoIDs);
        // The collection's LastSync survives the round trip along with its messages.
        Assert.Equal(messages.LastSync, loaded.LastSync);
    }

    [Fact]
    public void ABrokenMessageListLoadsEmpty()
    {
        Directory.CreateDirectory(folder);
        string file = Path.Combine(folder, "inbox.xml");
        // A cut-off file loads as an empty collection instead of throwing.
        File.WriteAllText(file, "<PMMessageCollection><Messages><Message>");

        Assert.Empty(XmlLoadSave.LoadPMMessage(file).Messages);
    }

    [Fact]
    public void OutgoingMessageKeepsItsSlidesButNotTheSignIn()
    {
        MMSMessage mms = new MMSMessage();
        mms.ToAddress = "5559876543";
        mms.Subject = "Hi";
        mms.PhoneNumber = "5551234567";
        mms.Password = "secret";
        Slide slide = new Slide();
        slide.FilePath = "/pictures/a.png";
        slide.Caption = "first";
        mms.Slides.Add(slide);

        // This overload picks its own file path and returns it, so the finally block deletes
        // whatever it chose.
        string file = XmlLoadSave.SaveMessage(mms);
        try
        {
            string text = File.ReadAllText(file);
            // Neither the sender's number nor the password is written out. PhoneNumber loads back
            // as an empty string.
            Assert.DoesNotContain("5551234567", text);
            Assert.DoesNotContain("secret", text);
            MMSMessage back = XmlLoadSave.LoadMessage(file);
            Assert.Equal("5559876543", back.ToAddress);
            Assert.Equal("first", ((Slide)back.Slides[0]).Caption);
            Assert.Equal(string.Empty, back.PhoneNumber);
        }
        finally
        {
            File.Delete(file);
        }
    }

    [Fact]
    public void LicenceRecordRoundTrips()
    {
        Lid lid = new Lid();
        // A 232-character key checks that a long value survives the round trip whole.
        lid.KEY = new string('k', 232);
        lid.DEVICE_ID = "device-1";
        string file = Path.Combine(folder, "lid.xml");

        XmlLoadSave.SaveMessage(lid, file);
        Lid back = XmlLoadSave.LoadLid(file);

        Assert.Equal(lid.KEY, back.KEY);
        Assert.Equal("device-1", back.DEVICE_ID);
    }

    [Fact]
    public void MessagesHashIsKeyedAndSortedByIdAndRefusesADuplicate()
    {
        PMMessageCollection messages = new PMMessageCollection();
        messages.Messages.Add(Message("b"));
        messages.Messages.Add(Message("a"));

        SortedList hash = messages.getMessagesHash();

        // Keys come back sorted, a before b, whatever order they were added in. Each maps to the
        // same message object.
        Assert.Equal(new object[] { "a", "b" }, new ArrayList(hash.Keys).ToArray());
        Assert.Same(messages.Messages[0], hash["b"]);
        messages.Messages.Add(Message("a"));
        // A second message with id a makes the keyed list throw ArgumentException.
        Assert.Throws<ArgumentException>(() => messages.getMessagesHash());
    }

    [Fact]
    public void ThumbIconNamesTheFirstPictureElseTheFirstVideo()
    {
        PMMessage message = Message("m", "42", "43");
        message.VideoIDs.Add("7");
        // The first picture id plus _pic is used, or else the first video id plus _vid, or else an
        // empty string.
        Assert.Equal("42_pic", message.ThumbIcon);
        message.PictureIDs.Clear();
        Assert.Equal("7_vid", message.ThumbIcon);
        message.VideoIDs.Clear();
        Assert.Equal(string.Empty, message.ThumbIcon);
    }

    [Fact]
    public void DateAsStringShowsTheReceivedDayOrTodayWhenItCannotBeRead()
    {
        PMMessage message = new PMMessage();
        message.RecvDate = "2008-06-20 10:15";
        // Only the date part of RecvDate is shown. Text that cannot be read, or null, shows today.
        Assert.Equal(new DateTime(2008, 6, 20).ToShortDateString(), message.DateAsString);
        message.RecvDate = "not a date";
        Assert.Equal(DateTime.Now.ToShortDateString(), message.DateAsString);
        message.RecvDate = null;
        Assert.Equal(DateTime.Now.ToShortDateString(), message.DateAsString);
    }
}
