// Stand-in for the OpenNETCF imaging types (the device's imaging factory and the image property
// types) that 003_OpenNETCF uses. Pictures are decoded and scaled for real with System.Drawing.
// A file that cannot be read or decoded gives a failure code and no bitmap, never an exception.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;

namespace OpenNETCF.Drawing.Imaging
{
    /// <summary>
    /// An unsigned fraction, as the picture properties store it.
    /// </summary>
    public struct Rational
    {
        public uint Numerator;
        public uint Denominator;

        public Rational(uint numerator, uint denominator)
        {
            Numerator = numerator;
            Denominator = denominator;
        }
    }

    /// <summary>
    /// The ids of a picture's properties; the callers name none.
    /// </summary>
    public enum ImageTag
    {
    }

    /// <summary>
    /// The TIFF/EXIF type codes of a picture property's value.
    /// </summary>
    public enum TagType
    {
        BYTE = 1,
        ASCII = 2,
        SHORT = 3,
        LONG = 4,
        RATIONAL = 5,
        UNDEFINED = 7,
        SLONG = 9,
        SRATIONAL = 10
    }

    public enum InterpolationHint
    {
        InterpolationHintDefault
    }

    public struct ImageInfo
    {
        public uint Width;
        public uint Height;
    }

    public interface IImage
    {
        uint GetImageInfo(out ImageInfo info);
    }

    public interface IBitmapImage
    {
    }

    public interface ImagingFactory
    {
        uint CreateImageFromFile(string filename, out IImage image);

        uint CreateBitmapFromImage(IImage image, uint width, uint height, System.Drawing.Imaging.PixelFormat pixelFormat, InterpolationHint hints, out IBitmapImage bitmap);
    }

    public class ImagingFactoryClass : ImagingFactory
    {
        private const uint S_OK = 0;
        private const uint E_FAIL = 0x80004005;

        public uint CreateImageFromFile(string filename, out IImage image)
        {
            try
            {
                Bitmap picture = new Bitmap(new MemoryStream(File.ReadAllBytes(filename)));
                if (picture.Width > 0 && picture.Height > 0)
                {
                    image = new DecodedImage(picture);
                    return S_OK;
                }
            }
            catch (Exception)
            {
            }
            image = new DecodedImage(null);
            return E_FAIL;
        }

        public uint CreateBitmapFromImage(IImage image, uint width, uint height, System.Drawing.Imaging.PixelFormat pixelFormat, InterpolationHint hints, out IBitmapImage bitmap)
        {
            Bitmap source = ((DecodedImage)image).Picture;
            if (source == null)
            {
                bitmap = null;
                return E_FAIL;
            }
            Bitmap scaled = new Bitmap((int)width, (int)height, pixelFormat);
            using (Graphics g = Graphics.FromImage(scaled))
            {
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.DrawImage(source, new Rectangle(0, 0, scaled.Width, scaled.Height));
            }
            bitmap = new ScaledBitmap(scaled);
            return S_OK;
        }

        private class DecodedImage : IImage
        {
            public readonly Bitmap Picture;

            public DecodedImage(Bitmap picture)
            {
                Picture = picture;
            }

            public uint GetImageInfo(out ImageInfo info)
            {
                info = new ImageInfo();
                if (Picture == null)
                {
                    return E_FAIL;
                }
                info.Width = (uint)Picture.Width;
                info.Height = (uint)Picture.Height;
                return S_OK;
            }
        }
    }

    internal class ScaledBitmap : IBitmapImage
    {
        public readonly Bitmap Picture;

        public ScaledBitmap(Bitmap picture)
        {
            Picture = picture;
        }
    }

    public static class ImageUtils
    {
        /// <summary>
        /// The bitmap behind an imaging-factory bitmap; null for none.
        /// </summary>
        public static Bitmap IBitmapImageToBitmap(IBitmapImage bitmap)
        {
            return bitmap == null ? null : ((ScaledBitmap)bitmap).Picture;
        }
    }
}
