/*
 * Builds and sends a picture message from a compose form. Picked files become Slide objects in
 * m_slides, whose order matches the rows of lbSlides; FillSlides rebuilds those rows after each
 * add or remove, and the selected row decides which slide the caption box edits. Prompt text left
 * in the message and caption boxes counts as empty through Entered. Send checks the address, the
 * slides and the stored sign-in, then calls the ElleVia login, album, upload, send and cleanup
 * steps in turn, skipping later steps once a step returns a non-empty string, which is then shown
 * as the error.
 */
using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using sysaDex.Skinning;

namespace GalveRio
{
    /// <summary>
    /// Compose: a picture message to one address, with a subject, a message and slides, each a
    /// picture with a caption. Send walks the picture-mail service's send path.
    /// </summary>
    public class mainFrm : Form
    {
        /// <summary>
        /// Lower-case extensions compared with the lower-cased extension of each picked file, so
        /// "A.JPG" passes; they match the picture filter in the open dialog.
        /// </summary>
        private static readonly string[] PictureTypes = { ".jpg", ".jpeg", ".gif", ".png", ".bmp" };
        /// <summary>
        /// Slide objects, index for index with the rows of lbSlides, so a list index selects the
        /// matching slide.
        /// </summary>
        private ArrayList m_slides = new ArrayList();

        private System.ComponentModel.IContainer components = null;
        private MainMenu mainMenu1;
        private MenuItem mnuSend;
        private MenuItem menuItem1;
        private MenuItem mnuAddPicture;
        private MenuItem mnuRemovePicture;
        private MenuItem menuItem2;
        private MenuItem mnuCancel;
        private MenuItem mnuExit;
        private Label labelTo;
        private TextBox tbTo;
        private Label labelSubject;
        private TextBox tbSubject;
        private TextBox tbMsg;
        private Label labelSlides;
        private ListBox lbSlides;
        private TextBox tbCaption;

        public mainFrm()
        {
            InitializeComponent();
            // Each box starts with its prompt; Entered and ClearPrompt compare against these same
            // constants.
            tbSubject.Text = PdaConstants.m_tbSubjectText;
            tbMsg.Text = PdaConstants.m_tbMsgText;
            tbCaption.Text = PdaConstants.m_tbCapText;
            // The list box takes the skin's list colors after the form colors are set.
            Skin.SetUIColors(this);
            lbSlides.BackColor = Skin.ListBackColor;
            lbSlides.ForeColor = Skin.ListForeColor;
        }

        /// <summary>
        /// A reply: the address and subject filled in.
        /// </summary>
        public mainFrm(string to, string subject)
            : this()
        {
            // These replace the prompts that the chained constructor put in, so a reply's subject
            // is sent as given.
            tbTo.Text = to;
            tbSubject.Text = subject;
        }

        /// <summary>
        /// The text of a box, or empty while it still shows its prompt.
        /// </summary>
        private static string Entered(TextBox box, string prompt)
        {
            // The match is exact, so typed text equal to the prompt also counts as empty.
            return box.Text == prompt ? string.Empty : box.Text;
        }

        private void ClearPrompt(object sender, EventArgs e)
        {
            // Only the message and caption boxes are wired to this on focus, so the subject prompt
            // is never cleared this way.
            TextBox box = (TextBox)sender;
            if (box.Text == PdaConstants.m_tbMsgText || box.Text == PdaConstants.m_tbCapText)
            {
                box.Text = string.Empty;
            }
        }

        private void AddPictures(string[] files)
        {
            bool invalid = false;
            foreach (string file in files)
            {
                // A file with an unlisted extension, or none, is skipped; one notice covers all
                // skipped files after the loop.
                if (Array.IndexOf(PictureTypes, Path.GetExtension(file).ToLower()) < 0)
                {
                    invalid = true;
                    continue;
                }
                Slide slide = new Slide();
                slide.FilePath = file;
                m_slides.Add(slide);
            }
            // Selects the last slide, which is the newest one when any were added; with no slides
            // this passes -1 and nothing is selected.
            FillSlides(m_slides.Count - 1);
            if (invalid)
            {
                MessageBox.Show(PdaConstants.invalidFileType);
            }
        }

        private void FillSlides(int selected)
        {
            lbSlides.Items.Clear();
            foreach (Slide slide in m_slides)
            {
                lbSlides.Items.Add(Path.GetFileName(slide.FilePath));
            }
            // Setting the index runs lbSlides_SelectedIndexChanged, which loads that slide's
            // caption into the caption box.
            lbSlides.SelectedIndex = selected;
        }

        private void mnuAddPicture_Click(object sender, EventArgs e)
        {
            using (OpenFileDialog dialog = new OpenFileDialog())
            {
                dialog.Filter = "Pictures|*.jpg;*.jpeg;*.gif;*.png;*.bmp|All files|*.*";
                dialog.Multiselect = true;
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    AddPictures(dialog.FileNames);
                }
            }
        }

        private void mnuRemovePicture_Click(object sender, EventArgs e)
        {
            if (lbSlides.SelectedIndex >= 0)
            {
                // The list box still holds the old rows and selection here, so the old index is
                // clamped to the new count: removing row 2 of 3 gives Min(2, 1) = 1, and removing
                // the only slide gives -1.
                m_slides.RemoveAt(lbSlides.SelectedIndex);
                FillSlides(Math.Min(lbSlides.SelectedIndex, m_slides.Count - 1));
            }
        }

        private void lbSlides_SelectedIndexChanged(object sender, EventArgs e)
        {
            tbCaption.Enabled = lbSlides.SelectedIndex >= 0;
            // Setting tbCaption.Text below raises tbCaption_TextChanged, which through Entered
            // stores an empty caption when the prompt is shown, so the prompt never becomes a
            // caption.
            string caption = lbSlides.SelectedIndex >= 0 ? ((Slide)m_slides[lbSlides.SelectedIndex]).Caption : string.Empty;
            tbCaption.Text = caption.Length > 0 ? caption : PdaConstants.m_tbCapText;
        }

        private void tbCaption_TextChanged(object sender, EventArgs e)
        {
            // No slide is selected while the constructor sets the prompt, so that first change
            // stores nothing.
            if (lbSlides.SelectedIndex >= 0)
            {
                ((Slide)m_slides[lbSlides.SelectedIndex]).Caption = Entered(tbCaption, PdaConstants.m_tbCapText);
            }
        }

        private void mnuSend_Click(object sender, EventArgs e)
        {
            // The checks run in order (address, then slides, then sign-in), and only the first
            // failure is reported.
            if (tbTo.Text.Trim().Length == 0)
            {
                MessageBox.Show("Please enter the phone number or email address to send to.");
                return;
            }
            if (m_slides.Count == 0)
            {
                MessageBox.Show("Please add a picture to send.");
                return;
            }
            if (string.IsNullOrEmpty(SettingConfig.PhoneNumber) || string.IsNullOrEmpty(SettingConfig.PicturePassword))
            {
                MessageBox.Show(PdaConstants.passwordNotSet);
                return;
            }

            MMSMessage mms = new MMSMessage();
            mms.ToAddress = tbTo.Text.Trim();
            // The subject is taken as shown, with no prompt check, so an untouched subject box
            // sends its prompt text as the subject.
            mms.Subject = tbSubject.Text;
            mms.Message = Entered(tbMsg, PdaConstants.m_tbMsgText);
            mms.Slides = m_slides;
            mms.PhoneNumber = SettingConfig.PhoneNumber;
            mms.Password = SettingConfig.PicturePassword;

            Cursor.Current = Cursors.WaitCursor;
            ElleVia service = new ElleVia(mms.PhoneNumber, mms.Password, mms);
            // An empty string means a step succeeded; any other string is the message shown to the
            // user.
            string result = service.login();
            if (result.Length == 0)
            {
                // An album left from a send that did not finish is removed first.
                if (service.preCleanup().Length == 0)
                {
                    service.cleanUp();
                }
                result = service.setupAlbum();
            }
            // Once the album is set up, cleanUp runs whether the upload or the send succeeded or
            // failed.
            if (result.Length == 0)
            {
                result = service.uploadSend();
                if (result.Length == 0)
                {
                    result = service.sendMsg();
                }
                service.cleanUp();
            }
            // The wait cursor is cleared before the message box so that the result is not shown
            // under it.
            Cursor.Current = Cursors.Default;

            MessageBox.Show(result.Length == 0 ? PdaConstants.successMsg : result);
            if (result.Length == 0)
            {
                Close();
            }
        }

        private void mnuCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void mnuExit_Click(object sender, EventArgs e)
        {
            // Sets the shared StartMenu.closeApp flag before closing; Cancel only closes this
            // form.
            StartMenu.closeApp = true;
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Only tbMsg and tbCaption get ClearPrompt on focus, and tbCaption starts disabled until
        /// lbSlides_SelectedIndexChanged finds a selected slide.
        /// </summary>
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuSend = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.mnuAddPicture = new System.Windows.Forms.MenuItem();
            this.mnuRemovePicture = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.mnuCancel = new System.Windows.Forms.MenuItem();
            this.mnuExit = new System.Windows.Forms.MenuItem();
            this.labelTo = new System.Windows.Forms.Label();
            this.tbTo = new System.Windows.Forms.TextBox();
            this.labelSubject = new System.Windows.Forms.Label();
            this.tbSubject = new System.Windows.Forms.TextBox();
            this.tbMsg = new System.Windows.Forms.TextBox();
            this.labelSlides = new System.Windows.Forms.Label();
            this.lbSlides = new System.Windows.Forms.ListBox();
            this.tbCaption = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuSend);
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            // 
            // mnuSend
            // 
            this.mnuSend.Text = "Send";
            this.mnuSend.Click += new System.EventHandler(this.mnuSend_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.MenuItems.Add(this.mnuAddPicture);
            this.menuItem1.MenuItems.Add(this.mnuRemovePicture);
            this.menuItem1.MenuItems.Add(this.menuItem2);
            this.menuItem1.MenuItems.Add(this.mnuCancel);
            this.menuItem1.MenuItems.Add(this.mnuExit);
            this.menuItem1.Text = "Menu";
            // 
            // mnuAddPicture
            // 
            this.mnuAddPicture.Text = "Add Picture";
            this.mnuAddPicture.Click += new System.EventHandler(this.mnuAddPicture_Click);
            // 
            // mnuRemovePicture
            // 
            this.mnuRemovePicture.Text = "Remove Picture";
            this.mnuRemovePicture.Click += new System.EventHandler(this.mnuRemovePicture_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "-";
            // 
            // mnuCancel
            // 
            this.mnuCancel.Text = "Cancel";
            this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);
            // 
            // mnuExit
            // 
            this.mnuExit.Text = "Exit";
            this.mnuExit.Click += new System.EventHandler(this.mnuExit_Click);
            // 
            // labelTo
            // 
            this.labelTo.Location = new System.Drawing.Point(4, 6);
            this.labelTo.Name = "labelTo";
            this.labelTo.Size = new System.Drawing.Size(56, 20);
            this.labelTo.Text = "To:";
            // 
            // tbTo
            // 
            this.tbTo.Location = new System.Drawing.Point(62, 4);
            this.tbTo.Name = "tbTo";
            this.tbTo.Size = new System.Drawing.Size(174, 21);
            this.tbTo.TabIndex = 0;
            // 
            // labelSubject
            // 
            this.labelSubject.Location = new System.Drawing.Point(4, 32);
            this.labelSubject.Name = "labelSubject";
            this.labelSubject.Size = new System.Drawing.Size(56, 20);
            this.labelSubject.Text = "Subject:";
            // 
            // tbSubject
            // 
            this.tbSubject.Location = new System.Drawing.Point(62, 30);
            this.tbSubject.Name = "tbSubject";
            this.tbSubject.Size = new System.Drawing.Size(174, 21);
            this.tbSubject.TabIndex = 1;
            // 
            // tbMsg
            // 
            this.tbMsg.Location = new System.Drawing.Point(4, 56);
            this.tbMsg.Multiline = true;
            this.tbMsg.Name = "tbMsg";
            this.tbMsg.Size = new System.Drawing.Size(232, 56);
            this.tbMsg.TabIndex = 2;
            this.tbMsg.GotFocus += new System.EventHandler(this.ClearPrompt);
            // 
            // labelSlides
            // 
            this.labelSlides.Location = new System.Drawing.Point(4, 118);
            this.labelSlides.Name = "labelSlides";
            this.labelSlides.Size = new System.Drawing.Size(232, 18);
            this.labelSlides.Text = "Pictures:";
            // 
            // lbSlides
            // 
            this.lbSlides.Location = new System.Drawing.Point(4, 136);
            this.lbSlides.Name = "lbSlides";
            this.lbSlides.Size = new System.Drawing.Size(232, 100);
            this.lbSlides.TabIndex = 3;
            this.lbSlides.SelectedIndexChanged += new System.EventHandler(this.lbSlides_SelectedIndexChanged);
            // 
            // tbCaption
            // 
            this.tbCaption.Enabled = false;
            this.tbCaption.Location = new System.Drawing.Point(4, 242);
            this.tbCaption.Name = "tbCaption";
            this.tbCaption.Size = new System.Drawing.Size(232, 21);
            this.tbCaption.TabIndex = 4;
            this.tbCaption.GotFocus += new System.EventHandler(this.ClearPrompt);
            this.tbCaption.TextChanged += new System.EventHandler(this.tbCaption_TextChanged);
            // 
            // mainFrm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.tbCaption);
            this.Controls.Add(this.lbSlides);
            this.Controls.Add(this.labelSlides);
            this.Controls.Add(this.tbMsg);
            this.Controls.Add(this.tbSubject);
            this.Controls.Add(this.labelSubject);
            this.Controls.Add(this.tbTo);
            this.Controls.Add(this.labelTo);
            this.Menu = this.mainMenu1;
            this.Name = "mainFrm";
            this.Text = "New Message";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
