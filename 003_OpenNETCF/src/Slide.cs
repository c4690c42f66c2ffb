/*
 * Holds one slide of a message: a caption, the path of its image file, and a bitmap. XML
 * serialization skips the bitmap and writes PictureArray instead, which is a JPEG made from the
 * file at FilePath.
 */
#region Using Directives

using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Xml.Serialization;
using Microsoft.VisualBasic;
using Microsoft.WindowsCE.Forms;
#endregion 

public class Slide
{
    public Slide()
    {}
    
    [XmlIgnore]
    public System.Drawing.Bitmap Picture
    { 
        get { return picture;}
        set { picture = value;}
    }

	public byte[] PictureArray
	{
		// Each read reloads FilePath scaled to 320 by 240; any exception yields a text image
		// instead.
		get
		{
			Bitmap resized;
			try
			{
				resized = GraphicsUtil.ResizeImageEx(FilePath, 320, 240);
			}
			catch (Exception)
			{
				resized = GraphicsUtil.CreateTextImage("Picture is too large to display", 320, 240);
			}
			using (resized)
			using (MemoryStream ms = new MemoryStream())
			{
				if (resized != null)
				{
					resized.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg);
					return ms.ToArray();
				}
				else
					return null;
			}
		}
		set
		{
			// Setting the bytes fills the bitmap, not FilePath.
			if (value != null)
				picture = new Bitmap(new MemoryStream(value));
			else
				picture = null;
		}
	}

    public string Caption = string.Empty;
    public string FilePath = string.Empty;
    private Bitmap picture;
}
