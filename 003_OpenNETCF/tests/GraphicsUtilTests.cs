/*
 * Checks GraphicsUtil's size arithmetic, its behaviour when a bitmap cannot be allocated, its GIF
 * header test, and resizing a picture file. File-based tests work in a temp folder made per
 * instance and deleted in Dispose.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using Xunit;

public class GraphicsUtilTests : IDisposable
{
    private readonly string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "graphics-" + Guid.NewGuid().ToString("N"))).FullName;

    public void Dispose()
    {
        Directory.Delete(folder, true);
    }

    [Fact]
    public void ScaledDimensionsFollowTheTargetsShorterSide()
    {
        // The target's shorter side sets the scale on its own axis. 176x144 has height 144, so 480
        // becomes 144 (factor 0.3) and 640 becomes 192. 120x160 has width 120, so 640 becomes 120
        // and 480 becomes 90.
        Assert.Equal(new Size(192, 144), GraphicsUtil.getScaledImageDimensions(640, 480, 176, 144));
        Assert.Equal(new Size(120, 90), GraphicsUtil.getScaledImageDimensions(640, 480, 120, 160));
    }

    [Fact]
    public void ResizeFitsTheWidthThenCapsTheHeight()
    {
        // 640x480 fitted to 176 wide is 176x132, which already fits within 144. For 100x300,
        // fitting to 176 wide would be far too tall, so the height is capped at 144 and the width
        // becomes 300 to 144, scale 0.48, giving 48.
        Assert.Equal(new Size(176, 132), GraphicsUtil.ResizeImage(640, 480, 176, 144, false));
        Assert.Equal(new Size(48, 144), GraphicsUtil.ResizeImage(100, 300, 176, 144, true));
        // With the flag false, the small 75x100 picture is stretched to 100 wide (100 * 100 / 75 =
        // 133 tall). With it true, the picture keeps its size.
        Assert.Equal(new Size(100, 133), GraphicsUtil.ResizeImage(75, 100, 100, 200, false));
        Assert.Equal(new Size(75, 100), GraphicsUtil.ResizeImage(75, 100, 100, 200, true));
    }

    [Fact]
    public void ResizingToABitmapTooLargeToAllocateFailsAfterOneRetry()
    {
        using (Bitmap picture = new Bitmap(4, 3))
        {
            // Runs on a task with a 30 second wait, so a retry that never ends fails the test
            // instead of hanging it.
            Task<Exception> resize = Task.Run(() => Record.Exception(() => GraphicsUtil.ResizeImage(picture, 60000, 60000)));
            Assert.True(resize.Wait(30000));
            Assert.IsType<OutOfMemoryException>(resize.Result);
        }
    }

    [Fact]
    public void GifIsKnownByItsHeader()
    {
        Assert.True(GraphicsUtil.IsValidGifFormat(new MemoryStream(Encoding.ASCII.GetBytes("GIF89a...."))));
        Assert.True(GraphicsUtil.IsValidGifFormat(new MemoryStream(Encoding.ASCII.GetBytes("GIF87a"))));
        Assert.False(GraphicsUtil.IsValidGifFormat(new MemoryStream(Encoding.ASCII.GetBytes("\x89PNG\r\n"))));
        // A null stream throws instead of answering false.
        Assert.Throws<ArgumentNullException>(() => GraphicsUtil.IsValidGifFormat((Stream)null));
    }

    [Fact]
    public void ResizeImageExScalesARealPictureAndKeepsASmallOne()
    {
        string large = Path.Combine(folder, "large.png");
        using (Bitmap picture = new Bitmap(800, 600))
        {
            using (Graphics g = Graphics.FromImage(picture))
            {
                g.Clear(Color.Red);
            }
            picture.Save(large, ImageFormat.Png);
        }

        using (Bitmap scaled = GraphicsUtil.ResizeImageEx(large, 320, 240))
        {
            Assert.Equal(new Size(320, 240), scaled.Size);
            // The centre pixel keeps the source colour after scaling.
            Assert.Equal(Color.Red.ToArgb(), scaled.GetPixel(160, 120).ToArgb());
        }
        using (Bitmap kept = GraphicsUtil.ResizeImageEx(large, 1024, 768))
        {
            // A target larger than the picture gives back the original 800x600.
            Assert.Equal(new Size(800, 600), kept.Size);
        }
    }

    [Fact]
    public void ResizeImageExGivesNullForAFileThatIsNoPicture()
    {
        string broken = Path.Combine(folder, "broken.jpg");
        File.WriteAllText(broken, "not a picture");

        Assert.Null(GraphicsUtil.ResizeImageEx(broken, 320, 240));
        // A missing file gives null as well, here with the extra flag set.
        Assert.Null(GraphicsUtil.ResizeImageEx(Path.Combine(folder, "missing.jpg"), 320, 240, true));
    }
}
