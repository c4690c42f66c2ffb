/*
 * Provides image helpers: checking GIF headers, drawing centered text into a new bitmap,
 * stretching a Bitmap with GDI+ drawing, and loading and shrinking image files through the imaging
 * COM interfaces (ImagingFactory, IImage, IBitmapImage). The file-based path asks the factory for
 * the stored width and height, picks a target size with one of the two size helpers, then has the
 * factory produce a 24bpp bitmap that ImageUtils turns into a Bitmap. The Bitmap and COM paths
 * each retry once after a forced collection and finalizer run; a second failure propagates to the
 * caller. GradientFill paints a two-color rectangle through the native gradient call on the
 * Graphics device context.
 */
using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;

using OpenNETCF.Drawing.Imaging;


/// <summary>
/// Holds no state; every member is static.
/// </summary>
public class GraphicsUtil 
{

    /// <summary>
    /// Opens the file for reading and checks its header; the stream is disposed on return, and a
    /// missing file throws from the FileStream constructor instead of returning false.
    /// </summary>
    public static bool  IsValidGifFormat(string fileName)
    {
        using (System.IO.FileStream fs=new FileStream(fileName, FileMode.Open, FileAccess.Read))
        {
            if (fs != null)
                return IsValidGifFormat(fs);

            return false;
        }
    }

    /*
     * Determines if the given stream starts with a GIF87a or GIF89a header.
     */
    public static bool IsValidGifFormat(Stream stream)
    {
        if (stream == null)
        {
            throw new ArgumentNullException("stream", "Argument 'stream' cannot be null.");
        }

        // Reads up to six bytes and leaves the stream advanced past them, so a caller that goes on
        // to decode the image must rewind first. Only the exact ASCII text GIF87a or GIF89a yields
        // true; a shorter read leaves zero bytes in the buffer and fails the comparison.
        byte[] stor = new byte[6];
        stream.Read(stor, 0, 6);
        string id = System.Text.Encoding.UTF8.GetString(stor, 0, stor.Length);
        return (id == "GIF89a" || id == "GIF87a");
    }

    /// <summary>
    /// Draws the text in bold 10-point Tahoma, dark gray, offset by half the space left after
    /// measuring it. Text larger than the image gets a negative offset and is clipped on both
    /// sides. The caller owns the returned bitmap.
    /// </summary>
    public static Bitmap CreateTextImage(string text, int width, int height)
{
        Bitmap returnImage = new Bitmap(width, height);
        using (Graphics gr = Graphics.FromImage(returnImage))
        {
            using (Font stLightText = new Font("Tahoma", 10, FontStyle.Bold))
            {
                SizeF stringSize = gr.MeasureString(text, stLightText);
                using (SolidBrush brush = new SolidBrush(Color.DarkGray))
                    gr.DrawString(text, stLightText, brush, (width - stringSize.Width) / 2f, (height - stringSize.Height) / 2f);
            }
        }
        return returnImage;
    }

    /// <summary>
    /// Stretches the whole source onto the target size without keeping the aspect ratio, so a
    /// 400x200 image resized to 100x100 comes out distorted.
    /// </summary>
    public static Bitmap ResizeImage(Bitmap image, int width, int height)
    {
        // Allows a single retry: the first OutOfMemoryException forces a collection and pending
        // finalizers, then jumps back to retry; a second one reaches the caller.
        bool retried = false;
    retry:
        try
        {
            Bitmap cropImage = new Bitmap(width, height);
            using (Graphics gr = Graphics.FromImage(cropImage))
            {
                gr.DrawImage(image, new Rectangle(0, 0, width, height), new Rectangle(0,0, image.Width, image.Height), GraphicsUnit.Pixel);
            }
            return cropImage;
        }
        catch (OutOfMemoryException) when (!retried)
        {
            // force GC and try again, once
            GC.Collect();
            GC.WaitForPendingFinalizers();
            retried = true;
            goto retry;
        }
    }

    public static Bitmap ResizeImageEx(string fileName, int desiredImageWidth, int desiredImageHeight)
{
        return ResizeImageEx(fileName, desiredImageWidth, desiredImageHeight, false);
    }

    public static Bitmap ResizeImageEx(string fileName, int desiredImageWidth, int desiredImageHeight, bool OnlyResizeIfWider)
{
        // Same one-retry pattern as ResizeImage, but triggered by a COMException from the imaging
        // factory.
        bool retried = false;
    retry:
        try
        {
            ImagingFactory imgFactory = new ImagingFactoryClass();

            IImage image;
            imgFactory.CreateImageFromFile(fileName, out image);

            //  get image attributes
            ImageInfo imgInfo;
            image.GetImageInfo(out imgInfo);
            Size oOrgSize = new Size((int)imgInfo.Width, (int)imgInfo.Height);

            //  only compute new dimensions if the picture is bigger than the output limits
            if (oOrgSize.Width >= desiredImageWidth || oOrgSize.Height >= desiredImageHeight)
{
                // Images smaller than both limits keep their stored size. Otherwise, true selects
                // the width-first integer helper, which may keep the original width, and false
                // selects the single-factor helper chosen by the orientation of the desired box.
                if (OnlyResizeIfWider)
                    oOrgSize = ResizeImage(oOrgSize.Width, oOrgSize.Height, desiredImageWidth, desiredImageHeight, OnlyResizeIfWider);
                else
                    oOrgSize = getScaledImageDimensions(oOrgSize.Width, oOrgSize.Height, desiredImageWidth, desiredImageHeight);
            }

            //  resize image
            IBitmapImage bitmapImage;
            // The factory scales the decoded image to the chosen size as 24 bits per pixel with
            // default interpolation.
            imgFactory.CreateBitmapFromImage(image,
                                             (UInt32) oOrgSize.Width,
                                             (UInt32) oOrgSize.Height,
                                             PixelFormat.Format24bppRgb,
                                             InterpolationHint.InterpolationHintDefault,
                                             out bitmapImage);

            return ImageUtils.IBitmapImageToBitmap(bitmapImage);
        }
        catch (COMException) when (!retried)
        {
            // force GC and try again, once
            GC.Collect();
            GC.WaitForPendingFinalizers();
            retried = true;
            goto retry;
        }
    }

    /// <summary>
    /// Reads only the stored dimensions through the imaging factory without creating a bitmap, and
    /// retries once on a COMException like ResizeImageEx.
    /// </summary>
    public static Size getLargeBitmapDimensions(string fileName)
{
        bool retried = false;
    retry:
        try
        {
            ImagingFactory imgFactory = new ImagingFactoryClass();

            IImage image;
            imgFactory.CreateImageFromFile(fileName, out image);

            //  get image attributes
            ImageInfo imgInfo;
            image.GetImageInfo(out imgInfo);
            return new Size((int)imgInfo.Width, (int)imgInfo.Height);
        }
        catch (COMException) when (!retried)
        {
            // force GC and try again, once
            GC.Collect();
            GC.WaitForPendingFinalizers();
            retried = true;
            goto retry;
        }
    }


#region Utility methods

    /// <summary>
    /// Scales both sides by one factor: the width ratio when the desired box is taller than wide,
    /// otherwise the height ratio. For example, 800x600 into 320x240 uses 240/600 = 0.4, giving
    /// 320x240; into 240x320 it uses 240/800 = 0.3, giving 240x180. The other side is not checked
    /// against its limit, and results are truncated.
    /// </summary>
    public static Size getScaledImageDimensions(int currentImageWidth, int currentImageHeight, int desiredImageWidth, int desiredImageHeight)
{
        double factor = 0.0;

        if (desiredImageHeight > desiredImageWidth)
            factor = (double)(desiredImageWidth) / currentImageWidth;
        else
            factor = (double)(desiredImageHeight) / currentImageHeight;

        return new Size((int)(currentImageWidth * factor), (int)(currentImageHeight * factor));

    }

    /// <summary>
    /// Fits the image by width first: the width becomes NewWidth (or stays the original when
    /// OnlyResizeIfWider is set and the image is already narrow enough), and the height follows
    /// proportionally. If that height exceeds MaxHeight, the height is pinned and the width
    /// recomputed. For example, 1000x500 to 400 wide with max 300 gives 400x200, while 300x600
    /// keeps width 300, gets height 600 &gt; 300, and becomes 150x300. Integer division truncates,
    /// and a zero original width throws DivideByZeroException.
    /// </summary>
    public static Size ResizeImage(int orgWidth, int orgHeight, int NewWidth, int MaxHeight, bool OnlyResizeIfWider)
    {
        if (OnlyResizeIfWider && (orgWidth <= NewWidth))
            NewWidth = orgWidth;

        int NewHeight = orgHeight * NewWidth / orgWidth;

        if (NewHeight > MaxHeight)
        {
            // Resize with height instead
            NewWidth = orgWidth * MaxHeight / orgHeight;
            NewHeight = MaxHeight;
        }
        return new Size(NewWidth, NewHeight);
    }

    /// <summary>
    /// Packs pixels row by row into R, G, B byte triples, so pixel (x, y) starts at index (y *
    /// Width + x) * 3; a 2x2 bitmap gives 12 bytes.
    /// </summary>
    private static byte[] ConvBitmapToArray(Bitmap bmp)
    {
        int idx = 0;
        byte[] rgb = new byte[bmp.Width * bmp.Height * 3];

        for (int y = 0; y <= bmp.Height - 1; y++)
        {
            for (int x = 0; x <= bmp.Width - 1; x++)
            {
                Color clr;

                clr = bmp.GetPixel(x, y);
                rgb[idx] = clr.R;
                rgb[idx + 1] = clr.G;
                rgb[idx + 2] = clr.B;
                idx = idx + 3;
            }
        }
        return rgb;
    }
}
#endregion

public class GradientFill
    {
    /// <summary>
    /// These values are passed unchanged as the native mode argument (0 horizontal, 1 vertical), so
    /// renumbering them changes the drawing.
    /// </summary>
    public enum FillDirection
        {
        LeftToRight = 0,
        TopToBottom = 1
        }

    /// <summary>
    /// This method will draw gradient filled rectangle.
    /// </summary>
    /// <param name="gr">Graphics object.</param>
        /// <param name="rc">Rectangle for gradient.</param>
        /// <param name="startColor">Gradient start color.</param>
        /// <param name="endColor">Gradient end color.</param>
        /// <param name="fillDir">Gradient fill shape direction.</param>
        public static bool Fill(Graphics gr, Rectangle rc, Color startColor, Color endColor, FillDirection fillDir)
            {
            // The gradient runs between two vertices, the top-left corner carrying startColor and
            // the bottom-right carrying endColor; the single GRADIENT_RECT links vertex 0 to
            // vertex 1.
            Win32Helper.TRIVERTEX[] vert = new Win32Helper.TRIVERTEX[2];

            vert[0] = new Win32Helper.TRIVERTEX(rc.X, rc.Y, startColor);
            vert[1] = new Win32Helper.TRIVERTEX(rc.Right, rc.Bottom, endColor);

            Win32Helper.GRADIENT_RECT[] gRect = new Win32Helper.GRADIENT_RECT[1] { 
                new Win32Helper.GRADIENT_RECT(0, 1)
            };

            // The native call draws on the device context, which is released before the Graphics
            // is used again; the call's boolean result is returned unchanged.
            IntPtr hdc = gr.GetHdc();
            bool result = Win32Helper.GradientFill(hdc, vert, (uint)vert.Length, gRect, (uint)gRect.Length, (uint)fillDir);
            gr.ReleaseHdc(hdc);

            return result;
            }

}
