/*
 * Checks StringUtility's text helpers: taking the address out of "Name <address>", writing
 * ten-digit phone numbers as "(NNN) NNN-NNNN", cutting a text with dots to a pixel width,
 * measuring wrapped text and finding a contact's name. The drawing tests measure with a Graphics
 * made from a 10 by 10 bitmap and a Tahoma 9 font. The contact test points DEVICE_FOLDER at a new
 * temp folder holding a contacts.txt, then clears the variable and deletes the folder even when an
 * assertion fails.
 */
using System;
using System.Drawing;
using System.IO;
using Xunit;

public class StringUtilityTests
{
    [Fact]
    public void StripEmailTakesTheAddressBetweenBrackets()
    {
        Assert.Equal("bob@mail.example", StringUtility.StripEmail("Bob Smith <bob@mail.example>"));
        Assert.Equal("5551234567", StringUtility.StripEmail("5551234567"));
        // Empty brackets hold no address, so the whole input comes back unchanged.
        Assert.Equal("Bob <>", StringUtility.StripEmail("Bob <>"));
    }

    [Fact]
    public void FormatPhoneWritesTenDigitNumbersInOneFormAndLeavesOthers()
    {
        // The leading 1 of an eleven-digit number is dropped, and the dashes, brackets and spaces
        // of the input make no difference to the result.
        Assert.Equal("(555) 123-4567", StringUtility.formatPhone("1-555-123-4567"));
        Assert.Equal("(555) 123-4567", StringUtility.formatPhone("(555) 123-4567"));
        Assert.Equal("(555) 123-4567", StringUtility.formatPhone("555-123-4567"));
        Assert.Equal("(555) 123-4567", StringUtility.formatPhone("5551234567"));
        // Seven digits are not ten, so the number is returned as given; an email address is also
        // left alone.
        Assert.Equal("5551234", StringUtility.formatPhone("5551234"));
        Assert.Equal("someone@mail.example", StringUtility.formatPhone("someone@mail.example"));
    }

    [Fact]
    public void ShortStringCutsALongTextWithDotsToTheWidth()
    {
        using (Bitmap canvas = new Bitmap(10, 10))
        using (Graphics g = Graphics.FromImage(canvas))
        using (Font font = new Font("Tahoma", 9))
        {
            Assert.Equal("Hi", StringUtility.ShortString(g, "Hi", font, 200));
            string cut = StringUtility.ShortString(g, "A subject far too long for the narrow label", font, 100);
            Assert.EndsWith("...", cut);
            // Dropping the three dots and one more character must leave a prefix of the original
            // text that measures under the 100-pixel width.
            Assert.StartsWith(cut.Substring(0, cut.Length - 4), "A subject far too long for the narrow label");
            Assert.True(g.MeasureString(cut.Substring(0, cut.Length - 4), font).Width < 100);
        }
    }

    [Fact]
    public void MeasureStringExtendCountsTheWrappedLines()
    {
        using (Bitmap canvas = new Bitmap(10, 10))
        using (Graphics g = Graphics.FromImage(canvas))
        using (Font font = new Font("Tahoma", 9))
        {
            float line = g.MeasureString("one two", font).Height;
            // The returned width is the width passed in, not the text's own width, and a text that
            // fits gives the height of one line.
            Assert.Equal(new SizeF(300, line), StringUtility.MeasureStringExtend(g, "one two", font, 300));
            SizeF wrapped = StringUtility.MeasureStringExtend(g, "one two three four five six seven eight nine ten", font, 60);
            Assert.Equal(60, wrapped.Width);
            // Ten words at 60 pixels must wrap to at least three lines, so the height is at least
            // three single-line heights.
            Assert.True(wrapped.Height >= 3 * g.MeasureString("one two three four five six seven eight nine ten", font).Height);
        }
    }

    [Fact]
    public void ContactNameComesFromThePhonesContactsByNumberOrEmail()
    {
        string device = Path.Combine(Path.GetTempPath(), "device-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(device);
        // Tab-separated columns are FirstName, LastName, mobile number, then the email fields; Ann
        // and Cy have only a first name and a first email.
        File.WriteAllLines(Path.Combine(device, "contacts.txt"), new[]
        {
            "Bob\tSmith\t(555) 123-4567",
            "Ann\t\t\tann@mail.example",
            "Cy\t\t\tcy@mail.org"
        });
        Environment.SetEnvironmentVariable("DEVICE_FOLDER", device);
        try
        {
            // The stored number "(555) 123-4567" matches the bare digits, and a contact with a
            // last name is given as "Last, First".
            Assert.Equal("Smith, Bob", StringUtility.GetContactName("5551234567"));
            // The address is taken out of the brackets before the lookup, and a contact without a
            // last name gives the first name alone.
            Assert.Equal("Ann", StringUtility.GetContactName("Ann <ann@mail.example>"));
            Assert.Equal("Cy", StringUtility.GetContactName("cy@mail.org"));
            // A number that matches no contact comes back unchanged.
            Assert.Equal("5550000000", StringUtility.GetContactName("5550000000"));
        }
        finally
        {
            Environment.SetEnvironmentVariable("DEVICE_FOLDER", null);
            Directory.Delete(device, true);
        }
    }
}
