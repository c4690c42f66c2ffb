/*
 * Shows one message in a form. The constructor fills header labels from a PMMessage, and setupUI
 * skins them, stacks them vertically and sizes the photo panel to the space that is left. On the
 * first activation a short timer defers RetrieveThumbImages until the form is visible. That method
 * collects medium thumbnail paths from the local cache, downloading missing ones through a
 * logged-in ElleVia, and shows the first one. Left and Right cycle through ImageArray with
 * wrap-around; Open, Return or a tap fetch and launch the original of the current item, and Save
 * All fetches every original. The isGettingImages flag makes these actions ignore input while
 * thumbnails load or a fetch runs.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Microsoft.WindowsMobile.PocketOutlook;
using GalveRio;
using sysaDex.Skinning;

namespace GalveRio
{
	/// <summary>
	/// Displays a single picture or video message.
	/// </summary>
	public class ViewMsg : System.Windows.Forms.Form
	{
		#region "Globals"

		// ***** Globals *****
		private PMMessage m_pmm;
        /// <summary>
        /// Passed to every download call, and selects the "To:" caption when it is OutBox.
        /// </summary>
        private MessageConfig.ConfigType m_currentFolder;

        // globals, use to store images
        private bool isFirstActivation = true;
        /// <summary>
        /// Paths of medium thumbnails, pictures first and then videos, in the order of the
        /// message's ID lists; null until the first visible activation runs RetrieveThumbImages.
        /// </summary>
        private System.Collections.ArrayList ImageArray;
        /// <summary>
        /// Index into ImageArray of the slide shown; KeyDown wraps it between 0 and Count - 1.
        /// </summary>
        private int m_currentImage = 0;
        /// <summary>
        /// Starts true so Open, Save All, Return and taps do nothing before RetrieveThumbImages has
        /// created ImageArray; afterwards it blocks re-entry while a fetch runs.
        /// </summary>
        private bool isGettingImages = true;
        /// <summary>
        /// pWidth and pHeight hold pbDisplay's size from before any resizePicbox call; every later
        /// image is fitted into this box.
        /// </summary>
        private int pWidth;
        private int pHeight;
		#endregion
		#region "Designer Generated Code"
		// ***** Designer Generated Code *****

		private System.ComponentModel.IContainer components;

        private MainMenu mainMenu1;
		/// <summary>
		/// menuItem1 is Back; menuItem2 is the Menu root holding menuItem7 (Reply, with menuItem5
		/// for MMS and menuItem9 for text), menuItem3 Save All, menuItem4 Open, mnuHelp and the
		/// separators menuItem6 and menuItem8.
		/// </summary>
		private MenuItem menuItem1;
		private MenuItem menuItem2;
		private MenuItem menuItem3;
		private MenuItem menuItem4;
		private MenuItem menuItem5;
		private MenuItem menuItem6;
        /// <summary>
        /// Thin line between the text header and the photo panel; setupUI moves it below the last
        /// visible header label.
        /// </summary>
        private I8Frame sepLine;
		private Label lblSubject;
		private Label labelSubject;
		/// <summary>
		/// Holds i8Frame1, which holds pbDisplay and lblSlideCount; resizePicbox sizes and centres
		/// it around each shown image.
		/// </summary>
		private Panel pnlPhotos;
        // ***** Designer Generated Code *****
        private I8Frame i8Frame1;
		private PictureBox pbDisplay;
		private Label lblSlideCount;
		private Label lblMsg;
		private Label lblFrom;
		private Label labelMessage;
		private Label lblDate;
		private Label labelFrom;
		private MenuItem menuItem8;
		private MenuItem mnuHelp;
        private MenuItem menuItem7;
        private MenuItem menuItem9;
		#endregion
		#region "Constructors"

		// ***** Constructors *****
		public ViewMsg(PMMessage pmm, MessageConfig.ConfigType msgConfig)
		{
			// ***** Required for Designer support *****
			InitializeComponent();
			// ***** Required for Designer support *****

            this.m_currentFolder = msgConfig;
			// Kept so thumbnail and original lookups can read the message's PictureIDs and
			// VideoIDs later.
			this.m_pmm = pmm;

			// to separate between MM4 and MM1=OutBox 
            if (msgConfig == MessageConfig.ConfigType.OutBox)
                this.labelFrom.Text = "To:";

            this.lblDate.Text = pmm.DateAsString;
            this.lblFrom.Text = pmm.From;
            // Ampersands are doubled so the label shows a literal "&" instead of treating it as a
            // mnemonic marker.
            this.lblMsg.Text = pmm.Message.Replace("&", "&&");
            this.lblSubject.Text = pmm.Subject.Replace("&", "&&");

            // Total slide count across both media kinds; RetrieveThumbImages later replaces the
            // label text with ImageArray.Count.
            int cnt = m_pmm.PictureIDs.Count + m_pmm.VideoIDs.Count;

            if (cnt > 0)
            {
                lblSlideCount.Text = "1 / " + cnt;
            }
            else
            {
                // With no media, the photo panel, separator and counter are hidden, and
                // RetrieveThumbImages adds nothing.
                pnlPhotos.Visible = false;
                sepLine.Visible = false;
                lblSlideCount.Visible = false;
            }

            // Must run after the label texts are set, because the layout measures that text to
            // size each label.
            setupUI();
		}

		private void setupUI()
		{           
			// sets the view mode of the controls.
			this.AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
			// Scaling is set to DPI against a 96-dpi base, the same values the designer sets.
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;

			//Start FOR DESKTOP UPDATE
			Color labelColor = Skin.LabelForeColor;
			Color formColor = Skin.FormBackColor;
            
			this.BackColor = formColor;

            // Skin colours are applied to every header label and the photo panel so they blend
            // with the form background.
            lblDate.ForeColor = labelColor;
            lblFrom.ForeColor = labelColor;
            lblMsg.ForeColor = labelColor;
            lblSubject.ForeColor = labelColor;
            labelFrom.ForeColor = labelColor;
            labelMessage.ForeColor = labelColor;
            labelSubject.ForeColor = labelColor;

            lblDate.BackColor = formColor;
            lblFrom.BackColor = formColor;
            lblMsg.BackColor = formColor;
            lblSubject.BackColor = formColor;
            labelFrom.BackColor = formColor;
            labelMessage.BackColor = formColor;
            labelSubject.BackColor = formColor;
            pnlPhotos.BackColor = formColor;
			//END FOR DESKTOP UPDATE

            int offset = 5;

			//--- USE GRAPHICS TO REPLACE THE MEASURESTRING

			Font font = this.lblFrom.Font;
            
            // A single Graphics is used for all measuring below and is disposed at the end of
            // setupUI.
            Graphics g = CreateGraphics();
            // ShortString is applied before measuring, so the From label's height is computed from
            // the text it will actually show.
            lblFrom.Text = StringUtility.ShortString(g, lblFrom.Text, font, lblFrom.Width);
			
			System.Drawing.SizeF size = StringUtility.MeasureStringExtend(g, lblFrom.Text, font, lblFrom.Width);
			lblFrom.Height = (int)size.Height;

			// position next to from label
			labelSubject.Location = new System.Drawing.Point(labelSubject.Location.X, lblFrom.Bounds.Bottom + offset);
			// Each value label is placed on the same row as its caption, offset pixels below the
			// previous row.
			lblSubject.Location = new System.Drawing.Point(lblSubject.Location.X, labelSubject.Location.Y);
			
			size = StringUtility.MeasureStringExtend(g, lblSubject.Text, font, lblSubject.Width);
			lblSubject.Height = (int)size.Height;

			bool hasMsg = true;
			// An empty message hides both the caption and the value, and the separator then
			// follows the subject row instead.
			if (string.IsNullOrEmpty(lblMsg.Text))
			{
				labelMessage.Visible = false;
				lblMsg.Visible = false;
				hasMsg = false;

			}
			else
			{
				labelMessage.Visible = true;
				lblMsg.Visible = true;
				//position next to subject label
				labelMessage.Location = new System.Drawing.Point(labelMessage.Location.X, lblSubject.Bounds.Bottom + offset);
				lblMsg.Location = new System.Drawing.Point(lblMsg.Location.X, labelMessage.Location.Y);
				
				//do the autosize
				size = StringUtility.MeasureStringExtend(g, lblMsg.Text, font, lblMsg.Width);
				lblMsg.Height = (int)size.Height;
				hasMsg = true;

			}

			//adjust separator position
            int nextTop = 0;
			// nextTop is the bottom of the last visible text row plus offset. With lblMsg ending
			// at 120, the separator sits at 125.
			if (hasMsg)
			{
                nextTop = lblMsg.Bounds.Bottom + offset;
			}
			else
			{
                nextTop = lblSubject.Bounds.Bottom + offset;
				// The Subject caption is hidden only when both the message and the subject are
				// empty.
				if (string.IsNullOrEmpty(lblSubject.Text))
				{
					labelSubject.Visible = false;
				}
			}
            sepLine.Location = new Point(sepLine.Location.X, nextTop);
            //position panel
            int heightRmder = this.ClientRectangle.Height - (sepLine.Location.Y + offset) - 2;

            pnlPhotos.Bounds = new Rectangle(pnlPhotos.Location.X,
                sepLine.Location.Y + offset,
                pnlPhotos.Width,
                heightRmder);
            g.Dispose();
		}

        /// <summary>
        /// Retrieve Thumbnail Images, if does not exist, download from origin
        /// </summary>
        private void RetrieveThumbImages()
        {
            // The wait cursor stays on for the whole retrieval, including any downloads, and is
            // reset at the end.
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            ElleVia mms = null;
            // Captured before resizePicbox changes the panel, since pbDisplay is anchored on all
            // sides and resizes with it.
            pWidth = this.pbDisplay.Width;
            pHeight = this.pbDisplay.Height;

            // The list is created once; a second call would append to it rather than rebuild it.
            if (ImageArray == null)
            {
                //Start FOR DESKTOP UPDATE
                ImageArray = new System.Collections.ArrayList();
                //End FOR DESKTOP UPDATE
            }

            if ((m_pmm.PictureIDs.Count > 0) || (m_pmm.VideoIDs.Count > 0))
			{
                string filename = string.Empty;

                for (int i = 0; i < (m_pmm.PictureIDs.Count); i++)
                {
                    string mediaID = (string)m_pmm.PictureIDs[i];

                    // Cache names swap '/' for '-', so an ID "x/y" maps to "cache\medium\x-y.jpg"
                    // under the application path.
                    filename = Utility.GetApplicationPath() +
                            @"cache\medium\" + mediaID.Replace('/', '-') + ".jpg";

                    // check if file exists -- in MEDIUM format
                    if (System.IO.File.Exists(filename))
                    {
                        try
                        {
                            ImageArray.Add(filename);
                        }
                        catch
                        {
                        }
                    }
                    else  //if it doesn't, download the medium
                    {
                        // One ElleVia session is created lazily and logged in only if some
                        // thumbnail is missing, then shared by the picture and video loops.
                        if (mms == null)
                        {
                            mms = new ElleVia(SettingConfig.PhoneNumber,
                                SettingConfig.PicturePassword,
                                null);
                            mms.login();
                        }
                        mms.DownloadMediumThumbnail(
                            mediaID,
                            MessageConfig.MediaType.Picture,
                            m_currentFolder);
                        try
                        {
                            // The expected path is recorded after the download request, so
                            // ImageArray holds exactly one entry per media ID, in ID order.
                            ImageArray.Add(filename);
                        }
                        catch {}
                    }
                }

                // Video thumbnails are also cached as .jpg; only the media type passed to the
                // download differs.
                for (int i = 0; i < (m_pmm.VideoIDs.Count); i++)
                {
                    String mediaID = (String)m_pmm.VideoIDs[i];

                    filename =   Utility.GetApplicationPath() +
                            @"cache\medium\" + mediaID.Replace('/', '-') + ".jpg";

                    // check if file exists -- in MEDIUM format
                    if (System.IO.File.Exists(filename))
                    {
                        try
                        {
                            ImageArray.Add(filename);
                        }
                        catch {}
                    }
                    else  //if it doesn't, download the medium
                    {
                        if (mms == null)
                        {
                            mms = new ElleVia(SettingConfig.PhoneNumber,
                                SettingConfig.PicturePassword,
                                null);
                            mms.login();
                        }
                        mms.DownloadMediumThumbnail(
                            mediaID,
                            MessageConfig.MediaType.Video,
                            m_currentFolder);
                        try
                        {
                            ImageArray.Add(filename);
                        }
                        catch {}
                    }
                }

                // Shows the first entry. If it cannot be loaded, the panel and image are left as
                // they are, but the counter still updates.
                if (ImageArray.Count > 0)
                {
                    String bfilename = (String)ImageArray[0];

                    // fit to PictureBox window.
                    Bitmap bmp = GraphicsUtil.ResizeImageEx(bfilename, pWidth, pHeight, true);
                    if (bmp != null)
                    {
                        resizePicbox(bmp.Width, bmp.Height);
                        pbDisplay.Image = bmp;
                    }
                    // Replaces the constructor's count with the number of collected paths, which
                    // matches the ID total.
                    lblSlideCount.Text = "1 / " + ImageArray.Count.ToString();
                    lblSlideCount.Visible = true;
                }
			}

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Resize Pic Box to Size of the image
        /// </summary>
        /// <param name="width">image width</param>
        /// <param name="height">image height</param>
        private void resizePicbox(int width, int height)
        {
            // The panel is the image plus 16 pixels and is centred by integer division. With a
            // 240-wide client and a 200-wide image, the panel is 216 wide at left 12.
            int padding = 16;
            pnlPhotos.Width = width + padding;
            pnlPhotos.Height = height + padding;
            // center
            int left = (this.ClientSize.Width - pnlPhotos.Width)/2;
            pnlPhotos.Location = new Point(left, pnlPhotos.Location.Y);
        }

        /// <summary>
        /// Retrieve and opens original media from the server
        /// </summary>
        private void getCurrentMedia()
        {
            // Returns when no entry exists at the current index, e.g. Count 0 with index 0. The
            // wait cursor and isGettingImages are left for the caller.
            if (ImageArray.Count < (m_currentImage + 1))
            {
                return;
            }

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            // The media ID is recovered from the thumbnail file name by reversing the '/' to '-'
            // substitution, then looked up in PictureIDs or VideoIDs.
            String mediaID = System.IO.Path.GetFileNameWithoutExtension((string)ImageArray[m_currentImage]);
            ElleVia mms = null;
            string origPath = string.Empty;

            if (!string.IsNullOrEmpty(mediaID))
            {
                // change from - to / for MMS fetch
                mediaID = mediaID.Replace('-', '/');

                if (m_pmm.PictureIDs.Contains(mediaID))
                {
                    // Originals are saved under SavePictureLocation with the same '-' naming, as
                    // .jpg for pictures.
                    origPath = SettingConfig.SavePictureLocation +
                            mediaID.Replace('/', '-') + ".jpg";
                    

                    // Either a .jpg or a .gif copy counts as already saved; which one exists
                    // decides the path that is launched.
                    if (System.IO.File.Exists(origPath) ||
                        System.IO.File.Exists(origPath.Replace(".jpg", ".gif")))
                    {
                        if (System.IO.File.Exists(origPath))
                        {
                            // A .jpg file whose content is GIF is renamed to .gif before
                            // launching, so later checks find the .gif name.
                            if (GraphicsUtil.IsValidGifFormat(origPath))
                            {
                                System.IO.File.Move(origPath, origPath.Replace(".jpg", ".gif"));
                                origPath = origPath.Replace(".jpg", ".gif");
                            }
                        }
                        else
                        {
                            // Only the .gif copy exists here, so the path is switched to it.
                            origPath = origPath.Replace(".jpg", ".gif");
                        }

                        launchFile(origPath);
                    }
                    else  //if it doesn't, download the original
                    {
                        // mms is always null at this point; the session is created and logged in
                        // just for this download.
                        if (mms == null)
                        {
                            mms = new ElleVia(SettingConfig.PhoneNumber,
                                SettingConfig.PicturePassword,
                                null);
                            mms.login();
                        }
                        mms.DownloadOriginal(
                            mediaID,
                            MessageConfig.MediaType.Picture,
                            m_currentFolder);
                        // After download the file is expected at the .jpg path; it is renamed to
                        // .gif when its content is GIF.
                        if (GraphicsUtil.IsValidGifFormat(origPath))
                        {
                            System.IO.File.Move(origPath, origPath.Replace(".jpg", ".gif"));
                            origPath = origPath.Replace(".jpg", ".gif");
                        }
                        launchFile(origPath);
                    }
                }
                else if (m_pmm.VideoIDs.Contains(mediaID))
                {
                    // Video originals are .3gp files with no GIF handling.
                    origPath = SettingConfig.SavePictureLocation +
                            mediaID.Replace('/', '-') + ".3gp";

                    if (System.IO.File.Exists(origPath))
                    {
                        launchFile(origPath);
                    }
                    else  //if it doesn't, download the original
                    {
                        if (mms == null)
                        {
                            mms = new ElleVia(SettingConfig.PhoneNumber,
                                SettingConfig.PicturePassword,
                                null);
                            // Videos log in with login(false) while pictures use login(): the
                            // sign-in then sends the browser name without its language.
                            mms.login(false);
                        }
                        mms.DownloadOriginal(
                            mediaID,
                            MessageConfig.MediaType.Video,
                            m_currentFolder);
                        launchFile(origPath);
                    }
                }
            }

            // Cleared here as well as by every caller, so the flag ends false whichever path ran.
            isGettingImages = false;
            Cursor.Current = System.Windows.Forms.Cursors.Default;

        }

        /// <summary>
        /// Download all Original Media from the server
        /// </summary>
        private void getAllMedia()
        {
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            // Walks every thumbnail path and makes sure its original is saved; unlike
            // getCurrentMedia nothing is launched.
            for (int f = 0; f < ImageArray.Count; f++)
            {
                String mediaID = System.IO.Path.GetFileNameWithoutExtension((string)ImageArray[f]);
                // Declared inside the loop, so each item that needs a download creates and logs in
                // its own ElleVia.
                ElleVia mms = null;
                String origPath = string.Empty;

                if (!string.IsNullOrEmpty(mediaID))
                {
                    // change from - to / for MMS fetch
                    mediaID = mediaID.Replace('-', '/');

                    if (m_pmm.PictureIDs.Contains(mediaID))
                    {
                        origPath = SettingConfig.SavePictureLocation +
                                mediaID.Replace('/', '-') + ".jpg";

                        // The existing-file branch only normalises the extension, renaming GIF
                        // content from .jpg to .gif.
                        if (System.IO.File.Exists(origPath) || System.IO.File.Exists(origPath.Replace(".jpg", ".gif")))
                        {
                            if (System.IO.File.Exists(origPath))
                            {
                                if (GraphicsUtil.IsValidGifFormat(origPath))
                                {
                                    System.IO.File.Move(origPath, origPath.Replace(".jpg", ".gif"));
                                    origPath = origPath.Replace(".jpg", ".gif");
                                }
                            }
                            else
                            {
                                origPath = origPath.Replace(".jpg", ".gif");
                            }
                        }
                        else  //if it doesn't, download the original
                        {
                            if (mms == null)
                            {
                                mms = new ElleVia(SettingConfig.PhoneNumber,
                                    SettingConfig.PicturePassword,
                                    null);
                                mms.login();
                            }
                            mms.DownloadOriginal(
                                mediaID,
                                MessageConfig.MediaType.Picture,
                                m_currentFolder);
                            // Same rename rule as for an existing file, applied right after the
                            // download.
                            if (GraphicsUtil.IsValidGifFormat(origPath))
                            {
                                System.IO.File.Move(origPath, origPath.Replace(".jpg", ".gif"));
                                origPath = origPath.Replace(".jpg", ".gif");
                            }
                        }
                    }
                    else if (m_pmm.VideoIDs.Contains(mediaID))
                    {
                        origPath = SettingConfig.SavePictureLocation +
                                mediaID.Replace('/', '-') + ".3gp";

                        // Videos are downloaded only when no .3gp original exists; an existing
                        // file is left untouched.
                        if (!System.IO.File.Exists(origPath))
                        {
                            if (mms == null)
                            {
                                mms = new ElleVia(SettingConfig.PhoneNumber,
                                    SettingConfig.PicturePassword,
                                    null);
                                mms.login(false);
                            }
                            mms.DownloadOriginal(
                                mediaID,
                                MessageConfig.MediaType.Video,
                                m_currentFolder);
                        }
                    }
                }
            }

            // Callers also clear this flag after the call returns.
            isGettingImages = false;
            Cursor.Current = System.Windows.Forms.Cursors.Default;
        }

        private void launchFile(String fileName)
        {
            // The cursor is reset before launching so the wait cursor does not stay up behind the
            // viewer.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            System.Diagnostics.Process process = new System.Diagnostics.Process();
            // The file is first opened through the shell with the Open verb, which picks the
            // viewer from the file type.
            try
            {
                process.StartInfo.FileName = fileName;
                process.StartInfo.Verb = "Open";
                process.StartInfo.UseShellExecute = true;
                process.Start();
            }
            catch
            {
                // If the shell launch throws, pimg.exe is started with the file as its argument; a
                // failure here is swallowed too.
                try
                {
                    process.StartInfo.FileName = "pimg.exe";
                    process.StartInfo.Arguments = fileName;
                    process.StartInfo.Verb = "Open";
                    process.StartInfo.UseShellExecute = true;
                    process.Start();
                    // Only this fallback path waits for the viewer to exit before returning.
                    process.WaitForExit();
                }
                catch {}
            }
            // Disposing frees the Process handle only; a started viewer keeps running.
            process.Dispose();
        }
		#endregion
		#region "Events"
		// ***** Event handlers *****

        private void menuItem1_Click(object sender, System.EventArgs e)
        {
            // Back closes the form.
            Close();
        }

        private void ViewMsg_Activated(object sender, System.EventArgs e)
        {
            // Only the first activation does any work; isFirstActivation is cleared once
            // thumbnails have been requested.
            if (isFirstActivation)
            {
                isGettingImages = true;
                // The same handler serves both the form's Activated event and the timer's Tick, so
                // the sender tells which one fired.
                Timer timer = sender as Timer;

                // Called from Activated, it only arms a 10 ms timer that calls back into this
                // handler and returns, so loading starts after activation finishes.
                if (timer == null)
                {
                    timer = new Timer();
                    timer.Tick += new EventHandler(this.ViewMsg_Activated);
                    timer.Interval = 10;
                    timer.Enabled = true;
                    return;
                }

                // Loading waits until the form is visible; until then each tick returns and the
                // timer keeps firing.
                if (this.Visible)
                {
                    // turn it off
                    isFirstActivation = false;
                    timer.Enabled = false;
                    timer.Tick -= new EventHandler(this.ViewMsg_Activated);
                    timer.Dispose();

                    // The timer is stopped, unhooked and disposed before the slow retrieval, so no
                    // second tick can re-enter.
                    RetrieveThumbImages();
                    isGettingImages = false;
                }
            }
        }

        private void ViewMsg_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if ((e.KeyCode == System.Windows.Forms.Keys.Up))
            {
                // AutoScrollPosition reads back negative, so -Y is the current offset. At a scroll
                // of 32, Up sets 16 and Down sets 48.
                AutoScrollPosition = new Point(0, -AutoScrollPosition.Y - 16);
            }

            if ((e.KeyCode == System.Windows.Forms.Keys.Down))
            {
                AutoScrollPosition = new Point(0, -AutoScrollPosition.Y + 16);
            }

            // Moves one slide back and wraps to the last slide below index 0.
            if ((e.KeyCode == System.Windows.Forms.Keys.Left) && ImageArray != null && ImageArray.Count > 0)
            {
                Bitmap bmp;
                Image shown = pbDisplay.Image;
                // The previous image is kept in shown and disposed only after a new bitmap has
                // replaced it.
                m_currentImage = m_currentImage - 1;

                if (m_currentImage >= 0)
                {
                    String bfilename = (String)ImageArray[m_currentImage];

                    //LOAD the original file to the picturebox (if it exists)
                    bmp = GraphicsUtil.ResizeImageEx(bfilename, pWidth, pHeight, true);
                    if (bmp != null)
                    {
                        // fit to PictureBox window.
                        pbDisplay.Image = bmp;

                    }
                    else
                    {
                        // When the previous entry cannot be loaded, the view jumps to the last
                        // entry instead.
                        m_currentImage = ImageArray.Count - 1;
                        bfilename = (String)ImageArray[m_currentImage];
                        bmp = GraphicsUtil.ResizeImageEx(bfilename, pWidth, pHeight, true);
                        if (bmp != null)
                        {
                            // fit to PictureBox window.
                            pbDisplay.Image = bmp;
                        }
                    }

                }
                else
                {
                    // Wrap-around: with 3 slides at index 0, Left selects index 2 and the counter
                    // reads "3 / 3".
                    m_currentImage = ImageArray.Count - 1;
                    String fileName = (String)ImageArray[m_currentImage];

                    //LOAD the original file to the picturebox (if it exists)
                    bmp = GraphicsUtil.ResizeImageEx(fileName, pWidth, pHeight, true);
                    if (bmp != null)
                    {
                        // fit to PictureBox window.
                        pbDisplay.Image = bmp;
                    }
                }

                // The panel, counter and disposal of the old image are updated only when a bitmap
                // was produced.
                if (bmp != null)
                {
                    resizePicbox(bmp.Width, bmp.Height);
                    // The int sum is computed before string concatenation, so index 1 of 3 gives
                    // "2 / 3".
                    lblSlideCount.Text = m_currentImage + 1 + " / " + ImageArray.Count.ToString();
                    if (shown != null)
                        shown.Dispose();
                }

            }

            if ((e.KeyCode == System.Windows.Forms.Keys.Right) && ImageArray != null && ImageArray.Count > 0)
            {
                Bitmap bmp;
                Image shown = pbDisplay.Image;
                // Moves one slide forward and wraps to index 0 after the last slide, mirroring
                // Left.
                m_currentImage = m_currentImage + 1;

                if (m_currentImage <= (ImageArray.Count - 1))
                {
                    string bfilename = (string)ImageArray[m_currentImage];

                    //LOAD the original file to the picturebox (if it exists)
                    bmp = GraphicsUtil.ResizeImageEx(bfilename, pWidth, pHeight, true);

                    if (bmp != null)
                    {
                        // fit to PictureBox window.
                        pbDisplay.Image = bmp;
                    }
                    else
                    {
                        // When the next entry cannot be loaded, the view falls back to the first
                        // entry.
                        m_currentImage = 0;
                        bfilename = (string)ImageArray[m_currentImage];
                        bmp = GraphicsUtil.ResizeImageEx(bfilename, pWidth, pHeight, true);
                        if (bmp != null)
                        {
                            // fit to PictureBox window.
                            pbDisplay.Image = bmp;
                        }
                    }


                }
                else
                {
                    m_currentImage = 0;
                    String fileName = (String)ImageArray[m_currentImage];

                    //LOAD the original file to the picturebox (if it exists)
                    bmp = GraphicsUtil.ResizeImageEx(fileName, pWidth, pHeight, true);
                    if (bmp != null)
                    {
                        // fit to PictureBox window.
                        pbDisplay.Image = bmp;
                    }
                }

                if (bmp != null)
                {
                    resizePicbox(bmp.Width, bmp.Height);
                    lblSlideCount.Text = m_currentImage + 1 + " / " + ImageArray.Count.ToString();
                    if (shown != null)
                        shown.Dispose();
                }

            }

            // Return opens the current original like the Open item, unless a retrieval or fetch is
            // already running.
            if (e.KeyCode == Keys.Return && !isGettingImages)
            {
                isGettingImages = true;
                getCurrentMedia();
                isGettingImages = false;
            }
        }

        private void pbDisplay_Click(object sender, System.EventArgs e)
        {
            // Ignores taps while thumbnails load or a fetch runs; the flag is set around the fetch
            // to block nested calls.
            if (isGettingImages)
                return;
            isGettingImages = true;
            getCurrentMedia();
            isGettingImages = false;
        }

        private void menuItem4_Click(object sender, System.EventArgs e)
        {
            //open the image in the list (currentimage)
			if (isGettingImages)
                return;
            isGettingImages = true;
            getCurrentMedia();
            isGettingImages = false;
        }

        private void menuItem3_Click(object sender, System.EventArgs e)
        {
			// Save All uses the same guard and flag handling as Open, but calls getAllMedia.
			if (isGettingImages)
                return;
            isGettingImages = true;
            getAllMedia();
            isGettingImages = false;
        }

        private void menuItem5_Click(object sender, System.EventArgs e)
        {
            //Start FOR DESKTOP UPDATE
            string mb = StringUtility.StripEmail(m_pmm.From);
            // Replies go only to an address StripEmail produced from the sender; an empty result
            // does nothing.
            if (!string.IsNullOrEmpty(mb))
            {
                // The compose form runs modally with this form as owner, and the subject is
                // prefixed "RE: "; the using block disposes it afterwards.
                using (mainFrm dlg = new mainFrm(mb, "RE: " + m_pmm.Subject))
                {
                    dlg.Owner = this;
                    dlg.ShowDialog();
                }
            }
            //End FOR DESKTOP UPDATE
        }

        private void mnuHelp_Click(object sender, System.EventArgs e)
        {
            Utility.OpenHelpURL();
        }

        private void menuItem9_Click(object sender, System.EventArgs e)
        {
            //Start FOR DESKTOP UPDATE
            string mb = StringUtility.StripEmail(m_pmm.From);
            if (!string.IsNullOrEmpty(mb))
            {
                String phone = mb;
                // check no NUMBER
                if (mb.IndexOf("@") != -1)
                    phone = string.Empty;

                SmsMessage newMessage;

                // An address containing "@" is not used as a phone number; the SMS compose form
                // then opens with no recipient.
                if (string.IsNullOrEmpty(phone))
                {
                    newMessage = new SmsMessage();
                }
                else
                {
                    newMessage = new SmsMessage(phone, "");
                }
                // Errors from opening the platform compose form are swallowed, so the reply item
                // simply does nothing when it fails.
                try
                {
                    MessagingApplication.DisplayComposeForm(newMessage);
                }
                catch {}
            }
            //End FOR DESKTOP UPDATE
        }

		#endregion
		#region " Windows Form Designer generated code "

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Designer components are disposed only on an explicit Dispose, not from the finalizer
			// path.
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
		private void InitializeComponent()
		{
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.menuItem9 = new System.Windows.Forms.MenuItem();
            this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.menuItem3 = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			this.mnuHelp = new System.Windows.Forms.MenuItem();
			this.lblSubject = new System.Windows.Forms.Label();
			this.labelSubject = new System.Windows.Forms.Label();
			this.pnlPhotos = new System.Windows.Forms.Panel();
			this.i8Frame1 = new I8Frame();
			this.pbDisplay = new System.Windows.Forms.PictureBox();
			this.lblSlideCount = new System.Windows.Forms.Label();
			this.lblMsg = new System.Windows.Forms.Label();
			this.lblFrom = new System.Windows.Forms.Label();
			this.labelMessage = new System.Windows.Forms.Label();
			this.lblDate = new System.Windows.Forms.Label();
			this.labelFrom = new System.Windows.Forms.Label();
            this.sepLine = new I8Frame();
			this.pnlPhotos.SuspendLayout();
			this.i8Frame1.SuspendLayout();
			this.SuspendLayout();
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.Add(this.menuItem1);
			this.mainMenu1.MenuItems.Add(this.menuItem2);
			// 
			// menuItem1
			// 
			this.menuItem1.Text = "Back";
			this.menuItem1.Click += new System.EventHandler(this.menuItem1_Click);
			// 
			// menuItem2
			// 
			this.menuItem2.MenuItems.Add(this.menuItem7);
			this.menuItem2.MenuItems.Add(this.menuItem6);
			this.menuItem2.MenuItems.Add(this.menuItem3);
			this.menuItem2.MenuItems.Add(this.menuItem4);
			this.menuItem2.MenuItems.Add(this.menuItem8);
			this.menuItem2.MenuItems.Add(this.mnuHelp);
			this.menuItem2.Text = "Menu";
			// 
			// menuItem7
			// 
			this.menuItem7.MenuItems.Add(this.menuItem5);
            this.menuItem7.MenuItems.Add(this.menuItem9);
			this.menuItem7.Text = "Reply";
			// 
			// menuItem5
			// 
			this.menuItem5.Text = "Reply As MMS";
			this.menuItem5.Click += new System.EventHandler(this.menuItem5_Click);
			// 
			// menuItem9
			// 
			this.menuItem9.Text = "Reply As Text";
			this.menuItem9.Click += new System.EventHandler(this.menuItem9_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Text = "-";
			// 
			// menuItem3
			// 
			this.menuItem3.Text = "Save All";
			this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Text = "Open";
			this.menuItem4.Click += new System.EventHandler(this.menuItem4_Click);
			// 
			// menuItem8
			// 
			this.menuItem8.Text = "-";
			// 
			// mnuHelp
			// 
			this.mnuHelp.Text = "Help";
			this.mnuHelp.Click += new System.EventHandler(this.mnuHelp_Click);
			// 
			// lblSubject
			// 
			this.lblSubject.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.lblSubject.Location = new System.Drawing.Point(73, 47);
			this.lblSubject.Name = "lblSubject";
			this.lblSubject.Size = new System.Drawing.Size(163, 20);
			this.lblSubject.Text = "label3";
			// 
			// labelSubject
			// 
			this.labelSubject.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.labelSubject.Location = new System.Drawing.Point(6, 48);
			this.labelSubject.Name = "labelSubject";
			this.labelSubject.Size = new System.Drawing.Size(63, 20);
			this.labelSubject.Text = "Subject:";
			// 
			// pnlPhotos
			// 
			this.pnlPhotos.Controls.Add(this.i8Frame1);
			this.pnlPhotos.Location = new System.Drawing.Point(6, 123);
			this.pnlPhotos.Name = "pnlPhotos";
			this.pnlPhotos.Size = new System.Drawing.Size(229, 142);
			// 
			// i8Frame1
			// 
			this.i8Frame1.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.i8Frame1.BackColor = System.Drawing.Color.White;
			this.i8Frame1.BStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.i8Frame1.Controls.Add(this.pbDisplay);
			this.i8Frame1.Controls.Add(this.lblSlideCount);
			this.i8Frame1.Location = new System.Drawing.Point(3, 3);
			this.i8Frame1.Name = "i8Frame1";
			this.i8Frame1.Size = new System.Drawing.Size(223, 136);
			// 
			// pbDisplay
			// 
			this.pbDisplay.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
						| System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.pbDisplay.BackColor = System.Drawing.Color.Black;
			this.pbDisplay.Location = new System.Drawing.Point(5, 5);
			this.pbDisplay.Name = "pbDisplay";
			this.pbDisplay.Size = new System.Drawing.Size(213, 111);
			this.pbDisplay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pbDisplay.Click += new System.EventHandler(this.pbDisplay_Click);
			// 
			// lblSlideCount
			// 
			this.lblSlideCount.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.lblSlideCount.Font = new System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular);
			this.lblSlideCount.Location = new System.Drawing.Point(5, 118);
			this.lblSlideCount.Name = "lblSlideCount";
			this.lblSlideCount.Size = new System.Drawing.Size(213, 17);
			this.lblSlideCount.Text = "1 / 1";
			this.lblSlideCount.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			// 
			// lblMsg
			// 
			this.lblMsg.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.lblMsg.Location = new System.Drawing.Point(73, 71);
			this.lblMsg.Name = "lblMsg";
			this.lblMsg.Size = new System.Drawing.Size(162, 49);
			this.lblMsg.Text = "lblMsg";
			// 
			// lblFrom
			// 
			this.lblFrom.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.lblFrom.Location = new System.Drawing.Point(73, 24);
			this.lblFrom.Name = "lblFrom";
			this.lblFrom.Size = new System.Drawing.Size(162, 20);
			this.lblFrom.Text = "lblFrom";
			// 
			// labelMessage
			// 
			this.labelMessage.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.labelMessage.Location = new System.Drawing.Point(5, 71);
			this.labelMessage.Name = "labelMessage";
			this.labelMessage.Size = new System.Drawing.Size(64, 20);
			this.labelMessage.Text = "Message:";
			// 
			// lblDate
			// 
			this.lblDate.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.lblDate.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.lblDate.Location = new System.Drawing.Point(135, 4);
			this.lblDate.Name = "lblDate";
			this.lblDate.Size = new System.Drawing.Size(100, 20);
			this.lblDate.Text = "lblDate";
			this.lblDate.TextAlign = System.Drawing.ContentAlignment.TopRight;
			// 
			// labelFrom
			// 
			this.labelFrom.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
			this.labelFrom.Location = new System.Drawing.Point(5, 25);
			this.labelFrom.Name = "labelFrom";
			this.labelFrom.Size = new System.Drawing.Size(64, 20);
			this.labelFrom.Text = "From:";
			// 
			// sepLine
			// 
			this.sepLine.Anchor = (System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
						| System.Windows.Forms.AnchorStyles.Right);
			this.sepLine.BackColor = System.Drawing.Color.DimGray;
			this.sepLine.BStyle = System.Windows.Forms.BorderStyle.None;
			this.sepLine.Location = new System.Drawing.Point(6, 95);
			this.sepLine.Name = "sepLine";
			this.sepLine.Size = new System.Drawing.Size(229, 2);
			// 
			// ViewMsg
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
			this.AutoScroll = true;
			this.ClientSize = new System.Drawing.Size(240, 268);
			this.Controls.Add(this.sepLine);
			this.Controls.Add(this.lblSubject);
			this.Controls.Add(this.labelSubject);
			this.Controls.Add(this.pnlPhotos);
			this.Controls.Add(this.lblMsg);
			this.Controls.Add(this.lblFrom);
			this.Controls.Add(this.labelMessage);
			this.Controls.Add(this.lblDate);
			this.Controls.Add(this.labelFrom);
			this.Menu = this.mainMenu1;
			this.Name = "ViewMsg";
			this.Text = "View Message";
			this.Activated += new System.EventHandler(this.ViewMsg_Activated);
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ViewMsg_KeyDown);
			this.pnlPhotos.ResumeLayout(false);
			this.i8Frame1.ResumeLayout(false);
			this.ResumeLayout(false);

		}


		#endregion
	}
}
