/*
 * Presents three message folders, Sent, Inbox and Saved, each backed by its own XML cache file
 * under the application path. The constructor builds and skins the form, then lists the Inbox from
 * its cache; when the dialog was opened with download set, Load then signs in and refreshes that
 * folder from the service. m_folder and m_messages hold the folder on screen and its loaded
 * collection, and each action that changes the collection writes it back to the cache before the
 * list is redrawn. Save moves an Inbox message into the Saved cache and Delete drops it, each
 * after calling the service.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using sysaDex.Skinning;

namespace GalveRio
{
    /// <summary>
    /// The Sent, Inbox and Saved folders. Each lists the messages of its cache file; Download
    /// refreshes the folder from the picture-mail service.
    /// </summary>
    public class Inbox : Form
    {
        /// <summary>
        /// The folder on screen; ShowFolder sets it, and Download, Open, Save and Delete use it to
        /// pick both the cache file and the folder passed to the service.
        /// </summary>
        private MessageConfig.ConfigType m_folder = MessageConfig.ConfigType.Inbox;
        /// <summary>
        /// The shown folder's messages, read from its cache or returned by the last download; list
        /// items tag these same objects, which Open, Save and Delete then change or remove.
        /// </summary>
        private PMMessageCollection m_messages;
        /// <summary>
        /// Set only by the constructor and read once in Load, so the download starts when the
        /// dialog is first shown, over the cached list already filled.
        /// </summary>
        private bool m_download;

        private System.ComponentModel.IContainer components = null;
        private MainMenu mainMenu1;
        private MenuItem mnuBack;
        private MenuItem menuItem1;
        private MenuItem mnuOpen;
        private MenuItem mnuDownload;
        private MenuItem menuItem2;
        private MenuItem mnuSave;
        private MenuItem mnuDelete;
        private OpenNETCF.Windows.Forms.Button2 btnSent;
        private OpenNETCF.Windows.Forms.Button2 btnInbox;
        private OpenNETCF.Windows.Forms.Button2 btnSaved;
        private ListView lvMessages;
        private ColumnHeader colFrom;
        private ColumnHeader colSubject;
        private ColumnHeader colDate;
        /// <summary>
        /// Thumbnails keyed by ThumbIcon; the list is never cleared, so images loaded in one folder
        /// are reused by key in the others.
        /// </summary>
        private ImageList imgThumbs;

        public static void InboxDialog(Form owner)
        {
            InboxDialog(owner, false);
        }

        /// <summary>
        /// Shows the folders over the owner; with download set, the Inbox is downloaded at once.
        /// </summary>
        public static void InboxDialog(Form owner, bool download)
        {
            // The using block disposes the form once the modal ShowDialog returns.
            using (Inbox inbox = new Inbox(download))
            {
                inbox.Owner = owner;
                inbox.ShowDialog();
            }
        }

        public Inbox(bool download)
        {
            // The designer controls must exist before setupUI skins them and ShowFolder fills the
            // list.
            InitializeComponent();
            m_download = download;
            setupUI();
            ShowFolder(MessageConfig.ConfigType.Inbox);
        }

        private void setupUI()
        {
            Skin.SetUIColors(this);
            lvMessages.BackColor = Skin.ListBackColor;
            lvMessages.ForeColor = Skin.ListForeColor;
            btnSent.BackgroundImage = Skin.InboxSent;
            btnInbox.BackgroundImage = Skin.InboxInbox;
            btnSaved.BackgroundImage = Skin.InboxSaved;
            foreach (Button button in new Button[] { btnSent, btnInbox, btnSaved })
            {
                button.BackColor = Skin.FormBackColor;
            }
        }

        /// <summary>
        /// Any folder other than Sent or Saved, OutBox included, maps to the Inbox cache file.
        /// </summary>
        private static string CacheFile(MessageConfig.ConfigType folder)
        {
            string name = folder == MessageConfig.ConfigType.Sent ? PdaConstants.CacheSent :
                folder == MessageConfig.ConfigType.Saved ? PdaConstants.CacheSaved : PdaConstants.CacheInbox;
            return Utility.GetApplicationPath() + name;
        }

        private static PMMessageCollection LoadCache(MessageConfig.ConfigType folder)
        {
            string file = CacheFile(folder);
            // A folder with no cache file yet lists as empty instead of failing.
            return File.Exists(file) ? XmlLoadSave.LoadPMMessage(file) : new PMMessageCollection();
        }

        private void ShowFolder(MessageConfig.ConfigType folder)
        {
            m_folder = folder;
            m_messages = LoadCache(folder);
            btnSent.ForeColor = folder == MessageConfig.ConfigType.Sent ? Skin.InboxButtonTextHighlight : Skin.InboxButtonText;
            btnInbox.ForeColor = folder == MessageConfig.ConfigType.Inbox ? Skin.InboxButtonTextHighlight : Skin.InboxButtonText;
            btnSaved.ForeColor = folder == MessageConfig.ConfigType.Saved ? Skin.InboxButtonTextHighlight : Skin.InboxButtonText;
            // Only Inbox messages can be moved to Saved; mnuSave_Click checks the folder again.
            mnuSave.Enabled = folder == MessageConfig.ConfigType.Inbox;
            // The first column shows message.From in every folder; only its header changes.
            colFrom.Text = folder == MessageConfig.ConfigType.Sent ? "To" : "From";
            FillList();
        }

        /// <summary>
        /// One row a message: its cached thumbnail, the sender as the contacts name them, the
        /// subject and the date; unread messages in bold.
        /// </summary>
        private void FillList()
        {
            // BeginUpdate holds repainting until EndUpdate while every item is rebuilt.
            lvMessages.BeginUpdate();
            lvMessages.Items.Clear();
            foreach (PMMessage message in m_messages.Messages)
            {
                // FromName is overwritten on the message object itself each time the list is
                // filled.
                message.FromName = StringUtility.GetContactName(message.From);
                ListViewItem item = new ListViewItem(new string[] { message.FromName, message.Subject, message.DateAsString });
                item.Tag = message;
                item.ImageKey = Thumbnail(message.ThumbIcon);
                if (!message.Read)
                {
                    // Unread items get their own bold copy of the list font; mnuOpen_Click resets
                    // it to the list font once read.
                    item.Font = new Font(lvMessages.Font, FontStyle.Bold);
                }
                lvMessages.Items.Add(item);
            }
            lvMessages.EndUpdate();
        }

        /// <summary>
        /// The image key of a message's thumbnail, loaded once from the thumbnail cache, where
        /// ElleVia stores it under the media id ("42_pic" is picture 42's).
        /// </summary>
        private string Thumbnail(string key)
        {
            // An empty key means no thumbnail, and a key already in the image list needs no second
            // load.
            if (key.Length == 0 || imgThumbs.Images.ContainsKey(key))
            {
                return key;
            }
            // The last four characters are dropped and slashes become dashes: the key "42_pic"
            // becomes "42" and the file ThumbFolder + "42.jpg". A non-empty key shorter than four
            // characters makes Substring throw.
            string file = Utility.GetApplicationPath() + PdaConstants.ThumbFolder + key.Substring(0, key.Length - 4).Replace('/', '-') + ".jpg";
            Bitmap thumbnail = GraphicsUtil.ResizeImageEx(file, imgThumbs.ImageSize.Width, imgThumbs.ImageSize.Height);
            // When no image comes back, the key is still returned; the item shows no image, and
            // the next fill tries the file again.
            if (thumbnail != null)
            {
                imgThumbs.Images.Add(key, thumbnail);
            }
            return key;
        }

        private PMMessage Selected
        {
            // With MultiSelect off, the first selected item is the only one; null when nothing is
            // selected.
            get { return lvMessages.SelectedItems.Count > 0 ? (PMMessage)lvMessages.SelectedItems[0].Tag : null; }
        }

        /// <summary>
        /// A signed-in session with the service, or null after showing why there is none.
        /// </summary>
        private ElleVia SignIn()
        {
            // Missing credentials are reported without contacting the service.
            if (string.IsNullOrEmpty(SettingConfig.PhoneNumber) || string.IsNullOrEmpty(SettingConfig.PicturePassword))
            {
                MessageBox.Show(PdaConstants.passwordNotSet);
                return null;
            }
            Cursor.Current = Cursors.WaitCursor;
            ElleVia service = new ElleVia(SettingConfig.PhoneNumber, SettingConfig.PicturePassword);
            // login returns null or empty on success, otherwise the text shown to the user.
            string result = service.login();
            Cursor.Current = Cursors.Default;
            if (!string.IsNullOrEmpty(result))
            {
                MessageBox.Show(result);
                return null;
            }
            return service;
        }

        private void Download()
        {
            ElleVia service = SignIn();
            if (service == null)
            {
                return;
            }
            Cursor.Current = Cursors.WaitCursor;
            // A null result means the request failed; the cache and the list then stay as they
            // were.
            PMMessageCollection messages = service.IncomingMessages(0, m_folder, m_messages.getMessagesHash(), false);
            Cursor.Current = Cursors.Default;
            if (messages == null)
            {
                MessageBox.Show(PdaConstants.connectFail);
                return;
            }
            // The downloaded collection replaces the shown one whole and is written to the
            // folder's cache before the list is redrawn.
            m_messages = messages;
            XmlLoadSave.SaveMessage(m_messages, CacheFile(m_folder));
            FillList();
        }

        private void Inbox_Load(object sender, EventArgs e)
        {
            if (m_download)
            {
                Download();
            }
        }

        private void mnuDownload_Click(object sender, EventArgs e)
        {
            Download();
        }

        /// <summary>
        /// Also runs on the list's ItemActivate.
        /// </summary>
        private void mnuOpen_Click(object sender, EventArgs e)
        {
            PMMessage message = Selected;
            if (message == null)
            {
                return;
            }
            message.Read = true;
            // The read flag is saved to the cache before the viewer opens.
            XmlLoadSave.SaveMessage(m_messages, CacheFile(m_folder));
            lvMessages.SelectedItems[0].Font = lvMessages.Font;
            // Sent messages name their recipient, which the viewer labels "To:".
            MessageConfig.ConfigType folder = m_folder == MessageConfig.ConfigType.Sent ? MessageConfig.ConfigType.OutBox : m_folder;
            using (ViewMsg view = new ViewMsg(message, folder))
            {
                view.Owner = this;
                view.ShowDialog();
            }
        }

        private void mnuSave_Click(object sender, EventArgs e)
        {
            PMMessage message = Selected;
            // With no selection or outside the Inbox, there is no sign-in and the click does
            // nothing.
            ElleVia service = message == null || m_folder != MessageConfig.ConfigType.Inbox ? null : SignIn();
            if (service == null)
            {
                return;
            }
            service.SaveMessage(message.MessageID, m_folder);
            // The message is removed and the Inbox cache is written first; the Saved cache is then
            // loaded, given the message at its top and written back.
            m_messages.Messages.Remove(message);
            XmlLoadSave.SaveMessage(m_messages, CacheFile(m_folder));
            PMMessageCollection saved = LoadCache(MessageConfig.ConfigType.Saved);
            saved.Messages.Insert(0, message);
            XmlLoadSave.SaveMessage(saved, CacheFile(MessageConfig.ConfigType.Saved));
            FillList();
        }

        private void mnuDelete_Click(object sender, EventArgs e)
        {
            PMMessage message = Selected;
            // Delete works in any folder; m_folder tells the service which folder the message is
            // in.
            ElleVia service = message == null ? null : SignIn();
            if (service == null)
            {
                return;
            }
            service.DeleteMessage(message.MessageID, m_folder);
            m_messages.Messages.Remove(message);
            XmlLoadSave.SaveMessage(m_messages, CacheFile(m_folder));
            FillList();
        }

        private void mnuBack_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void btnSent_Click(object sender, EventArgs e)
        {
            ShowFolder(MessageConfig.ConfigType.Sent);
        }

        private void btnInbox_Click(object sender, EventArgs e)
        {
            ShowFolder(MessageConfig.ConfigType.Inbox);
        }

        private void btnSaved_Click(object sender, EventArgs e)
        {
            ShowFolder(MessageConfig.ConfigType.Saved);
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
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuBack = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.mnuOpen = new System.Windows.Forms.MenuItem();
            this.mnuDownload = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.mnuSave = new System.Windows.Forms.MenuItem();
            this.mnuDelete = new System.Windows.Forms.MenuItem();
            this.btnSent = new OpenNETCF.Windows.Forms.Button2();
            this.btnInbox = new OpenNETCF.Windows.Forms.Button2();
            this.btnSaved = new OpenNETCF.Windows.Forms.Button2();
            this.lvMessages = new System.Windows.Forms.ListView();
            this.colFrom = new System.Windows.Forms.ColumnHeader();
            this.colSubject = new System.Windows.Forms.ColumnHeader();
            this.colDate = new System.Windows.Forms.ColumnHeader();
            this.imgThumbs = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuBack);
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            // 
            // mnuBack
            // 
            this.mnuBack.Text = "Back";
            this.mnuBack.Click += new System.EventHandler(this.mnuBack_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.MenuItems.Add(this.mnuOpen);
            this.menuItem1.MenuItems.Add(this.mnuDownload);
            this.menuItem1.MenuItems.Add(this.menuItem2);
            this.menuItem1.MenuItems.Add(this.mnuSave);
            this.menuItem1.MenuItems.Add(this.mnuDelete);
            this.menuItem1.Text = "Menu";
            // 
            // mnuOpen
            // 
            this.mnuOpen.Text = "Open";
            this.mnuOpen.Click += new System.EventHandler(this.mnuOpen_Click);
            // 
            // mnuDownload
            // 
            this.mnuDownload.Text = "Download";
            this.mnuDownload.Click += new System.EventHandler(this.mnuDownload_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "-";
            // 
            // mnuSave
            // 
            this.mnuSave.Text = "Save";
            this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
            // 
            // mnuDelete
            // 
            this.mnuDelete.Text = "Delete";
            this.mnuDelete.Click += new System.EventHandler(this.mnuDelete_Click);
            // 
            // btnSent
            // 
            this.btnSent.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.btnSent.Location = new System.Drawing.Point(0, 0);
            this.btnSent.Name = "btnSent";
            this.btnSent.Size = new System.Drawing.Size(80, 28);
            this.btnSent.TabIndex = 1;
            this.btnSent.Text = "Sent";
            this.btnSent.Click += new System.EventHandler(this.btnSent_Click);
            // 
            // btnInbox
            // 
            this.btnInbox.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.btnInbox.Location = new System.Drawing.Point(80, 0);
            this.btnInbox.Name = "btnInbox";
            this.btnInbox.Size = new System.Drawing.Size(80, 28);
            this.btnInbox.TabIndex = 2;
            this.btnInbox.Text = "Inbox";
            this.btnInbox.Click += new System.EventHandler(this.btnInbox_Click);
            // 
            // btnSaved
            // 
            this.btnSaved.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold);
            this.btnSaved.Location = new System.Drawing.Point(160, 0);
            this.btnSaved.Name = "btnSaved";
            this.btnSaved.Size = new System.Drawing.Size(80, 28);
            this.btnSaved.TabIndex = 3;
            this.btnSaved.Text = "Saved";
            this.btnSaved.Click += new System.EventHandler(this.btnSaved_Click);
            // 
            // lvMessages
            // 
            this.lvMessages.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lvMessages.Columns.Add(this.colFrom);
            this.lvMessages.Columns.Add(this.colSubject);
            this.lvMessages.Columns.Add(this.colDate);
            this.lvMessages.FullRowSelect = true;
            this.lvMessages.HideSelection = false;
            this.lvMessages.Location = new System.Drawing.Point(0, 28);
            this.lvMessages.MultiSelect = false;
            this.lvMessages.Name = "lvMessages";
            this.lvMessages.Size = new System.Drawing.Size(240, 240);
            this.lvMessages.SmallImageList = this.imgThumbs;
            this.lvMessages.TabIndex = 0;
            this.lvMessages.View = System.Windows.Forms.View.Details;
            this.lvMessages.ItemActivate += new System.EventHandler(this.mnuOpen_Click);
            // 
            // colFrom
            // 
            this.colFrom.Text = "From";
            this.colFrom.Width = 100;
            // 
            // colSubject
            // 
            this.colSubject.Text = "Subject";
            this.colSubject.Width = 80;
            // 
            // colDate
            // 
            this.colDate.Text = "Date";
            this.colDate.Width = 56;
            // 
            // imgThumbs
            // 
            this.imgThumbs.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit;
            this.imgThumbs.ImageSize = new System.Drawing.Size(32, 32);
            // 
            // Inbox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.lvMessages);
            this.Controls.Add(this.btnSaved);
            this.Controls.Add(this.btnInbox);
            this.Controls.Add(this.btnSent);
            this.Menu = this.mainMenu1;
            this.Name = "Inbox";
            this.Text = "Messages";
            this.Load += new System.EventHandler(this.Inbox_Load);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
