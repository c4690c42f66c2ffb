/*
 * Runs the application's main screen, which starts the inbox, compose, settings and update dialogs
 * and watches incoming text messages. The constructor may minimize the window, builds the controls
 * and, depending on the Startup argument, opens the inbox or compose dialog modally before the
 * form is shown. Load then applies skins, sets up the static MessageInterceptor from the settings,
 * and asks for credentials if any are missing. When a matching message arrives, WM5 gets a
 * vibration and a Yes/No box; other platforms minimize and get a notification bubble with Download
 * and Dismiss soft keys. Closing the form disposes the interceptor.
 */
#region Using Directives
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Microsoft.WindowsMobile.PocketOutlook;
using Microsoft.WindowsMobile.PocketOutlook.MessageInterception;
using syritia.windowsce.forms;
using OpenNETCF.WindowsMobile;
using sysaDex.Skinning;
#endregion

namespace GalveRio
{
    /// <summary>
    /// Main Menu
    /// </summary>
    public class StartMenu : Form
    {
        #region Variables
        /// <summary>
        /// Backing field for isNewMessage; it starts false and nothing else in this class writes
        /// it.
        /// </summary>
        private bool m_NewMessage = false;

        //Allow app to exit
        public static bool closeApp = false;

        /// <summary>
        /// Set by initializeMI when interception is enabled and disposed by disconnectMI when the
        /// form closes; it stays null if interception was never enabled.
        /// </summary>
        public static MessageInterceptor m_smsInterceptor = null;

        //vibrate
        private System.Windows.Forms.Timer spVibe;
        #endregion

        #region Controls
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.MainMenu mainMenu1;
        private OpenNETCF.Windows.Forms.Button2 btnMessages;
        private OpenNETCF.Windows.Forms.Button2 btnGallery;
        private OpenNETCF.Windows.Forms.Button2 btnCompose;
        private OpenNETCF.Windows.Forms.Button2 btnSettings;
        private OpenNETCF.Windows.Forms.Button2 btnExit;
        /// <summary>
        /// mnuCheckAct and menuItem10 both run mnuCheckAct_Click; their texts switch between update
        /// wording and "Activate" depending on Utility.AH().
        /// </summary>
        private System.Windows.Forms.MenuItem mnuCheckAct;
        private System.Windows.Forms.MenuItem menuItem6;
        private System.Windows.Forms.MenuItem menuItem5;
        private System.Windows.Forms.MenuItem menuItem4;
        private System.Windows.Forms.MenuItem menuItem3;
        private System.Windows.Forms.MenuItem menuItem2;
        private System.Windows.Forms.MenuItem menuItem8;
        private System.Windows.Forms.MenuItem menuItem7;
        private System.Windows.Forms.PictureBox pbBackground;
        private System.Windows.Forms.MenuItem menuItem9;
        private System.Windows.Forms.MenuItem menuItem10;
        private System.Windows.Forms.MenuItem menuItem11;
        private System.Windows.Forms.MenuItem menuItem12;
        private System.Windows.Forms.MenuItem menuItem1;
        private System.Windows.Forms.MenuItem mnuHelp;
        #endregion

        /// <summary>
        /// Is this a new message.
        /// </summary>
        public bool isNewMessage
        {
            get { return m_NewMessage; }
            set { m_NewMessage = value; }
        }


        /// <summary>
        /// Initialization
        /// </summary>
        public StartMenu()
            : this(Startup.Normal)
        {
        }

        /// <summary>
        /// Main Start menu.
        /// </summary>
        /// <param name="sArg">start settings</param>
        public StartMenu(Startup sArg)
        {
            // Minimizing happens only on platforms other than WM5 with MinimizeOnStart set, and it
            // happens before any control exists.
            if (EnvironmentEx.PlatformName != Platform.WM5) //Pocket PC 2003 does not take control when minimized.
            {
                //Minimize
                if (SettingConfig.MinimizeOnStart)
                    EnvironmentEx.MinimizeApplication(this);
            }
            
            // Must run before the menu texts are changed below, because mnuCheckAct and menuItem10
            // are null until InitializeComponent creates them.
            InitializeComponent();

            // When Utility.AH() returns false, both update entries read "Activate", matching the
            // activation branch that mnuCheckAct_Click takes in the same case.
            if (!Utility.AH())
            {
                mnuCheckAct.Text = "Activate";
                menuItem10.Text = "Activate";
            }

            // A NewMessage start opens the inbox only if a phone number or a password is set; with
            // both empty no branch matches and no dialog opens. These dialogs are modal and run
            // inside the constructor, so they finish before Load applies skins or sets up
            // interception.
            if (sArg == Startup.NewMessage && (!string.IsNullOrEmpty(SettingConfig.PhoneNumber) ||
                    !string.IsNullOrEmpty(SettingConfig.PicturePassword)))
            {
                // The second argument true is also passed on the new-message paths in the receive
                // handler and the notification's Download key.
                Inbox.InboxDialog(this, true);
            }
            else if (sArg == Startup.Compose)
            {
                // The form stays blocked here until the compose dialog closes.
                mainFrm newmsg = new mainFrm();
                newmsg.Owner = this;
                newmsg.ShowDialog();
            }
            else if (sArg == Startup.Inbox)
            {
                Inbox.InboxDialog(this);
            }
        }


        /// <summary>
        /// Has three outcomes. With persistent interception, it registers a launcher once and
        /// reuses that registration afterwards. Without persistence, it uses an interceptor that
        /// lives only while the app runs and removes any old launcher registration. With
        /// interception disabled, it disposes the current interceptor and removes the registration.
        /// </summary>
        private void initializeMI()
        {
            if (SettingConfig.EnableIntercept)
            {
                // Matches any message whose body contains the fixed text below, ignoring case.
                MessageCondition myMsgCondition = new MessageCondition();
                myMsgCondition.Property = MessageProperty.Body;
                myMsgCondition.ComparisonType = MessagePropertyComparisonType.Contains;
                myMsgCondition.ComparisonValue = "pictures.sprintpcs.com/?";
                myMsgCondition.CaseSensitive = false;

                if (SettingConfig.EnablePersistIntercept)
                {
                    // Checking first keeps the launcher from being registered twice. When it is
                    // already registered, the interceptor is reopened by id, so the condition and
                    // action stored with that registration apply instead of myMsgCondition.
                    if (!MessageInterceptor.IsApplicationLauncherEnabled("mimevan.sysadex"))
                    {
                        m_smsInterceptor = new MessageInterceptor(InterceptionAction.NotifyAndDelete);
                        m_smsInterceptor.MessageCondition = myMsgCondition;

                        //enable Launcher
                        string fl = Utility.GetApplicationPathEXE();
                        // The launcher starts the executable at this path with "SMSArrived" as its
                        // argument when a matching message arrives while the app is not running.
                        m_smsInterceptor.EnableApplicationLauncher("mimevan.sysadex", fl, "SMSArrived");
                    }
                    else
                    {
                        m_smsInterceptor = new MessageInterceptor("mimevan.sysadex");
                    }

                }
                else
                {
                    m_smsInterceptor = new MessageInterceptor(InterceptionAction.NotifyAndDelete);
                    m_smsInterceptor.MessageCondition = myMsgCondition;
                    // Without this, a launcher registered in an earlier persistent run would keep
                    // starting the app after persistence was switched off.
                    StartMenu.disablePersistentIntercept();
                }

                // Attached in both enabled branches, including the reopened registration, so this
                // form handles matches while it is open.
                m_smsInterceptor.MessageReceived += new MessageInterceptorEventHandler(SmsInterceptor_MessageReceived);


            }
            else
            {

                //disconnect interceptor
                disconnectMI();

                //disable Launcher
                disablePersistentIntercept();
            }

        }

        /// <summary>
        /// Disable Persistent Intercept
        /// </summary>
        public static void disablePersistentIntercept()
        {
            // This method is static and may run before or after an interceptor of this run exists,
            // so it reopens the registered one by id just to disable it.
            if (MessageInterceptor.IsApplicationLauncherEnabled("mimevan.sysadex"))
            {
                // The temporary instance is disposed by the using block; m_smsInterceptor is left
                // as it was.
                using (MessageInterceptor registered = new MessageInterceptor("mimevan.sysadex"))
                {
                    //Disable
                    registered.DisableApplicationLauncher();
                }
            }
        }

        /// <summary>
        /// Disconnect Message Interceptor
        /// </summary>
        private void disconnectMI()
        {
            // Null when interception was never enabled, so there is nothing to release.
            if (m_smsInterceptor != null)
            {
                // With persistence on, the handler is left attached and only Dispose runs; the
                // launcher registration stays in place because DisableApplicationLauncher is not
                // called here.
                if (!SettingConfig.EnablePersistIntercept)
                    m_smsInterceptor.MessageReceived -= new MessageInterceptorEventHandler(SmsInterceptor_MessageReceived);

                m_smsInterceptor.Dispose();
            }
        }


        /// <summary>
        /// Message Received
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SmsInterceptor_MessageReceived(object sender, MessageInterceptorEventArgs e)
        {
            // Needs only one of the two credentials, whereas Load prompts when either one is
            // missing.
            if (!string.IsNullOrEmpty(SettingConfig.PhoneNumber) || !string.IsNullOrEmpty(SettingConfig.PicturePassword))
            {
                string from = string.Empty;

                // WM5 uses a modal MessageBox with "\r\n" after the sender name. Other platforms
                // use the notification bubble with "<br/>" as the separator, because that text is
                // shown as HTML.
                if (EnvironmentEx.PlatformName == Platform.WM5) //Pocket PC 2003 does not take control when minimized.
                {
                    //not sure if message interception has latency issues//
                    try
                    {                       
                        // If the cast fails or From is null, the exception is swallowed and from
                        // stays empty, so the prompt still appears without a name. For a sender
                        // named X, the text becomes "X\r\nYou have a new Multimedia Message...".
                        SmsMessage tsm = (SmsMessage)e.Message;
                        from = tsm.From.Name + "\r\n";
                    }
                    catch
                    {
                    }
                   


                    try
                    {
                        //vibrate
                        if (Vibrate.Play())
                        {
                            // A new timer is created for each vibration; spVibe_Tick disposes it
                            // after 2000 ms, so each one fires only once.
                            spVibe = new System.Windows.Forms.Timer();
                            spVibe.Interval = 2000;
                            spVibe.Tick += new System.EventHandler(this.spVibe_Tick);
                            spVibe.Enabled = true;
                        }
                    }
                    catch
                    {
                    }

                    //Prompt user for the download
                    if (MessageBox.Show(from + "You have a new Multimedia Message. Would you like to download it?",
                        "New Message", MessageBoxButtons.YesNo,
                        MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                    {
                        // Yes opens the inbox in new-message mode, the same path as the
                        // notification's Download key.
                        Inbox.InboxDialog(this, true);
                    }
                    else if (SettingConfig.EnablePersistIntercept)
                    {
                        // Declining closes the app only when persistence is on, since the
                        // registered launcher can start it again for the next match.
                        Close();
                    }
                }
                else
                {
                    try
                    {
                        // A failed minimize is ignored so that the notification is still sent.
                        EnvironmentEx.MinimizeApplication(this);
                    }
                    catch
                    {
                    }

                    //not sure if message interception has latency issues//
                    try
                    {
                        SmsMessage tsm = (SmsMessage)e.Message;
                        from = tsm.From.Name + "<br/>";
                    }
                    catch
                    {
                    }

                    //Prompt user for the download
                    SendNotification(from + "You have Picture Mail! Would you like to download it?");
                }

            }

        } //end message recieved


        /// <summary>
        /// Runs once per timer: the ticking timer disposes itself on the first tick so vibration
        /// stops after a single 2-second interval.
        /// </summary>
        void spVibe_Tick(object sender, EventArgs e)
        {
            // Turns off the vibration after 2 seconds.
            try
            {
                ((System.Windows.Forms.Timer)sender).Dispose();
                // Runs after the timer is disposed; an exception from either call is swallowed, so
                // a tick never throws.
                Vibrate.Stop();
            }
            catch
            {
            }
        }

        
        #region Form Events
        /// <summary>
        /// Releases the interceptor when the form closes, so this form stops receiving
        /// MessageReceived.
        /// </summary>
        private void StartMenu_Closed(object sender, EventArgs e)
        {
            disconnectMI();
        }


        /// <summary>
        /// Both soft keys use the Dismiss type, so either key closes the bubble. The left one,
        /// labelled Download, then opens the inbox, and the right one closes the app only when
        /// persistence is on. The icon is loaded from NotifyIcon.ico in the application folder only
        /// if that file exists.
        /// </summary>
        private void SendNotification(string msg)
        {
            const syritia.windowsce.forms.SoftKeyType AcceptKey = syritia.windowsce.forms.SoftKeyType.Dismiss;
            const syritia.windowsce.forms.SoftKeyType CloseButton = syritia.windowsce.forms.SoftKeyType.Dismiss;

            //notify user with popup
            NotificationWithSoftKeys myNotification = new NotificationWithSoftKeys();
            string notifyIcon = Utility.GetApplicationPath() + @"/NotifyIcon.ico";

            if (System.IO.File.Exists(notifyIcon))
            {

                using (FileStream FileStream = new FileStream(notifyIcon, FileMode.Open, FileAccess.Read))
                {
                    myNotification.Icon = new Icon(FileStream);
                }

            }

            myNotification.Caption = "sysaDex Picture Mail";
            myNotification.Text = msg;
            myNotification.RightSoftKey = new NotificationSoftKey(CloseButton, "Dismiss");
            myNotification.LeftSoftKey = new NotificationSoftKey(AcceptKey, "Download");
            myNotification.LeftSoftKeyClick += new System.EventHandler(softkeyNotification_LeftSoftKeyClick);
            myNotification.RightSoftKeyClick += new System.EventHandler(softkeyNotification_RightSoftKeyClick);

            // Setting Visible shows the bubble; the notification object is kept only by its event
            // handlers, not by a field.
            myNotification.Visible = true;

        }

        private void softkeyNotification_RightSoftKeyClick(Object sender, EventArgs e)
        {
            if (SettingConfig.EnablePersistIntercept)
            {
                //Close the app
                Close();
            }
        }

        private void softkeyNotification_LeftSoftKeyClick(Object sender, EventArgs e)
        {
            // Restores the window first, because the non-WM5 receive path minimized it before
            // notifying.
            EnvironmentEx.ShowApplication(this);
            Inbox.InboxDialog(this, true);
        }


        /// <summary>
        /// Order matters here: skins are applied first, then interception is set up from the
        /// current settings, and only then does the credential prompt appear. For example, with a
        /// phone number set and an empty password, the prompt is still shown.
        /// </summary>
        private void StartMenu_Load(object sender, EventArgs e)
        {

            //Setup skins/settings/etc
            setupUI();

            //initialize the message interceptor.
            initializeMI();

            if (string.IsNullOrEmpty(SettingConfig.PhoneNumber) || string.IsNullOrEmpty(SettingConfig.PicturePassword))
            {
                //Prompt user to enter Settings, if not set.
                if (MessageBox.Show("Your Picture Mail Username and Password is not setup. " +
                    "Would you like to add this information now?", "Welcome",
                    MessageBoxButtons.YesNo,
                    MessageBoxIcon.Information, MessageBoxDefaultButton.Button1) == DialogResult.Yes)
                {
                    Settings.SettingsDialog(this);
                }
            }
        }

        /// <summary>
        /// Each skin image replaces the designer look only when it is non-null, so a missing skin
        /// keeps the plain RoyalBlue button or an empty background.
        /// </summary>
        private void setupUI()
        {
            //load skins
            if (Skin.StartMenuBackground != null)
            {
                pbBackground.Image = Skin.StartMenuBackground;
            }

            if (Skin.StartMenuMessages != null)
            {
                btnMessages.BackgroundImage = Skin.StartMenuMessages;
            }

            if (Skin.StartMenuGallery != null)
            {
                btnGallery.BackgroundImage = Skin.StartMenuGallery;
            }

            if (Skin.StartMenuCompose != null)
            {
                btnCompose.BackgroundImage = Skin.StartMenuCompose;
            }

            if (Skin.StartMenuSettings != null)
            {
                btnSettings.BackgroundImage = Skin.StartMenuSettings;
            }

            if (Skin.StartMenuExit != null)
            {
                btnExit.BackgroundImage = Skin.StartMenuExit;
            }

            // Makes the top button the selected one when the menu opens.
            btnMessages.Focus();
        }
        #endregion

        #region Button Events
        /// <summary>
        /// Exit app
        /// </summary>
        private void mnuExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Exit App
        /// </summary>
        private void btnExit_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Main Settings
        /// </summary>
        private void btnSettings_Click(object sender, EventArgs e)
        {
            Settings.SettingsDialog(this);
        }

        /// <summary>
        /// Create New Message
        /// </summary>
        private void btnCompose_Click(object sender, EventArgs e)
        {
            // closeApp is static, so it is reset first; otherwise a true left over from an earlier
            // compose would close this form at once. If it is true after the dialog returns, the
            // start menu closes as well.
            closeApp = false;
            using (mainFrm mainFrm = new mainFrm())
            {
                mainFrm.Owner = this;
                mainFrm.ShowDialog();

            }
            if (closeApp)
            {
                this.Close();
            }
        }

        /// <summary>
        /// Show Download Area
        /// </summary>
        private void btnGallery_Click(object sender, EventArgs e)
        {
            MessageBox.Show("Coming Soon");
        }

        /// <summary>
        /// Show Inbox
        /// </summary>
        private void btnMessages_Click(object sender, EventArgs e)
        {
            Inbox.InboxDialog(this);
        }
        #endregion

        #region Menu Events
        /// <summary>
        /// About
        /// </summary>
        private void menuItem3_Click(object sender, EventArgs e)
        {
            // The About form is disposed when its modal dialog returns.
            using (About about = new About())
            {
                about.Owner = this;
                about.ShowDialog();
            }
        }

        /// <summary>
        /// Clear the cache
        /// </summary>
        private void menuItem7_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show("Clear the message cache?", "Clear Cache", MessageBoxButtons.YesNo,
                MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
            {
                // Deletes the contents of the cache folder under the application path, and only
                // after the user confirms; No is the default button.
                string cachelocation = Utility.GetApplicationPath() + "cache\\";
                Utility.DeleteAllFiles(cachelocation);
            }

        }


        /// <summary>
        /// Check for updates
        /// </summary>
        private void mnuCheckAct_Click(object sender, EventArgs e)
        {
            // The wait cursor covers the checks below. Each branch resets it before showing a
            // message box, and the final reset covers the paths that show nothing.
            Cursor.Current = Cursors.WaitCursor;

            if (Utility.AH())
            {
                // When an update is found and the user agrees, the download URL is opened and the
                // app closes; No keeps it running.
                if (Utility.CheckUpdate())
                {
                    Cursor.Current = Cursors.Default;
                    if (MessageBox.Show("A new version is available, would you like to download it? " +
                        "If yes, IE will attempt to download new version and sysaDex will close."
                        , "New Version", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                    {
                        Utility.OpenDownloadURL();
                        Close();
                    }
                }
                else
                {
                    Cursor.Current = Cursors.Default;
                    MessageBox.Show("No updates available!");
                }
            }
            else
            {
                // Runs only when Utility.AH() returned false. The result of Utility.FB() decides
                // which message is shown, and Utility.AH() is then checked again to decide whether
                // to restore the update labels.
                if (!Utility.FB())
                {
                    Cursor.Current = Cursors.Default;
                    MessageBox.Show("We could not activate your copy of sysaDex. " +
                        "Make sure you have donated and received a comfirmation email.");
                }
                else
                {
                    Cursor.Current = Cursors.Default;
                    MessageBox.Show("Thank You, very much. " +
                        "sysaDex is now activated! " +
                        "You may need to restart sysaDex, to enable all available features.");
                }

                // After a successful check, both menu entries go back to update wording, so the
                // next click takes the update branch.
                if (Utility.AH())
                {
                    mnuCheckAct.Text = "Updates";
                    menuItem10.Text = "Check For Updates";
                }

            }

            Cursor.Current = Cursors.Default;

        }

        private void menuItem12_Click(object sender, EventArgs e)
        {
            Utility.OpenDonationURL();
        }

        /// <summary>
        /// Help
        /// </summary>
        private void mnuHelp_Click(object sender, EventArgs e)
        {
            Utility.OpenHelpURL();
        }
        #endregion

        #region Disposable
        /// <summary>
        /// Disposes the container only when it is non-null and disposing is true, then lets the
        /// base form release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Builds two soft-key menus: mnuCheckAct on the left and "Menu" on the right, with a
        /// submenu in which "-" entries are separators. Some entries reuse button handlers: New
        /// Message runs btnCompose_Click and Settings runs btnSettings_Click. The five buttons sit
        /// 43 px apart from y=26 (40 px tall plus a 3 px gap). pbBackground is added last, so it
        /// lies behind them and fills the form.
        /// </summary>
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuCheckAct = new System.Windows.Forms.MenuItem();
            this.menuItem9 = new System.Windows.Forms.MenuItem();
            this.menuItem6 = new System.Windows.Forms.MenuItem();
            this.menuItem8 = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.menuItem5 = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.menuItem11 = new System.Windows.Forms.MenuItem();
            this.menuItem10 = new System.Windows.Forms.MenuItem();
            this.menuItem12 = new System.Windows.Forms.MenuItem();
            this.menuItem3 = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.pbBackground = new System.Windows.Forms.PictureBox();
            this.btnExit = new OpenNETCF.Windows.Forms.Button2();
            this.btnSettings = new OpenNETCF.Windows.Forms.Button2();
            this.btnCompose = new OpenNETCF.Windows.Forms.Button2();
            this.btnGallery = new OpenNETCF.Windows.Forms.Button2();
            this.btnMessages = new OpenNETCF.Windows.Forms.Button2();
            this.mnuHelp = new System.Windows.Forms.MenuItem();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuCheckAct);
            this.mainMenu1.MenuItems.Add(this.menuItem9);
            // 
            // mnuCheckAct
            // 
            this.mnuCheckAct.Text = "Updates";
            this.mnuCheckAct.Click += new System.EventHandler(this.mnuCheckAct_Click);
            // 
            // menuItem9
            // 
            this.menuItem9.MenuItems.Add(this.menuItem6);
            this.menuItem9.MenuItems.Add(this.menuItem8);
            this.menuItem9.MenuItems.Add(this.menuItem7);
            this.menuItem9.MenuItems.Add(this.menuItem5);
            this.menuItem9.MenuItems.Add(this.menuItem4);
            this.menuItem9.MenuItems.Add(this.menuItem11);
            this.menuItem9.MenuItems.Add(this.mnuHelp);
            this.menuItem9.MenuItems.Add(this.menuItem10);
            this.menuItem9.MenuItems.Add(this.menuItem12);
            this.menuItem9.MenuItems.Add(this.menuItem3);
            this.menuItem9.MenuItems.Add(this.menuItem1);
            this.menuItem9.MenuItems.Add(this.menuItem2);
            this.menuItem9.Text = "Menu";
            // 
            // menuItem6
            // 
            this.menuItem6.Text = "New Message";
            this.menuItem6.Click += new System.EventHandler(this.btnCompose_Click);
            // 
            // menuItem8
            // 
            this.menuItem8.Text = "-";
            // 
            // menuItem7
            // 
            this.menuItem7.Text = "Clear Cache";
            this.menuItem7.Click += new System.EventHandler(this.menuItem7_Click);
            // 
            // menuItem5
            // 
            this.menuItem5.Text = "-";
            // 
            // menuItem4
            // 
            this.menuItem4.Text = "Settings";
            this.menuItem4.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // menuItem11
            // 
            this.menuItem11.Text = "-";
            // 
            // menuItem10
            // 
            this.menuItem10.Text = "Check For Update";
            this.menuItem10.Click += new System.EventHandler(this.mnuCheckAct_Click);
            // 
            // menuItem12
            // 
            this.menuItem12.Text = "Donate";
            this.menuItem12.Click += new System.EventHandler(this.menuItem12_Click);
            // 
            // menuItem3
            // 
            this.menuItem3.Text = "About";
            this.menuItem3.Click += new System.EventHandler(this.menuItem3_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.Text = "-";
            // 
            // menuItem2
            // 
            this.menuItem2.Text = "Exit";
            this.menuItem2.Click += new System.EventHandler(this.mnuExit_Click);
            // 
            // pbBackground
            // 
            this.pbBackground.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pbBackground.Location = new System.Drawing.Point(0, 0);
            this.pbBackground.Name = "pbBackground";
            this.pbBackground.Size = new System.Drawing.Size(240, 268);
            this.pbBackground.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            // 
            // btnExit
            // 
            this.btnExit.ActiveBorderColor = System.Drawing.Color.Empty;
            this.btnExit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExit.BackColor = System.Drawing.Color.RoyalBlue;
            this.btnExit.BackgroundImage = null;
            this.btnExit.BorderColor = System.Drawing.Color.Empty;
            this.btnExit.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Bold);
            this.btnExit.ForeColor = System.Drawing.Color.AliceBlue;
            this.btnExit.Location = new System.Drawing.Point(9, 198);
            this.btnExit.Name = "btnExit";
            this.btnExit.SelectedBorderColor = System.Drawing.Color.White;
            this.btnExit.Size = new System.Drawing.Size(223, 40);
            this.btnExit.TabIndex = 4;
            this.btnExit.Text = "Exit";
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // btnSettings
            // 
            this.btnSettings.ActiveBorderColor = System.Drawing.Color.Empty;
            this.btnSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnSettings.BackColor = System.Drawing.Color.RoyalBlue;
            this.btnSettings.BackgroundImage = null;
            this.btnSettings.BorderColor = System.Drawing.Color.Empty;
            this.btnSettings.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Bold);
            this.btnSettings.ForeColor = System.Drawing.Color.AliceBlue;
            this.btnSettings.Location = new System.Drawing.Point(9, 155);
            this.btnSettings.Name = "btnSettings";
            this.btnSettings.SelectedBorderColor = System.Drawing.Color.White;
            this.btnSettings.Size = new System.Drawing.Size(223, 40);
            this.btnSettings.TabIndex = 3;
            this.btnSettings.Text = "Settings";
            this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
            // 
            // btnCompose
            // 
            this.btnCompose.ActiveBorderColor = System.Drawing.Color.Empty;
            this.btnCompose.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCompose.BackColor = System.Drawing.Color.RoyalBlue;
            this.btnCompose.BackgroundImage = null;
            this.btnCompose.BorderColor = System.Drawing.Color.Empty;
            this.btnCompose.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Bold);
            this.btnCompose.ForeColor = System.Drawing.Color.AliceBlue;
            this.btnCompose.Location = new System.Drawing.Point(9, 112);
            this.btnCompose.Name = "btnCompose";
            this.btnCompose.SelectedBorderColor = System.Drawing.Color.White;
            this.btnCompose.Size = new System.Drawing.Size(223, 40);
            this.btnCompose.TabIndex = 2;
            this.btnCompose.Text = "Compose";
            this.btnCompose.Click += new System.EventHandler(this.btnCompose_Click);
            // 
            // btnGallery
            // 
            this.btnGallery.ActiveBorderColor = System.Drawing.Color.Empty;
            this.btnGallery.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnGallery.BackColor = System.Drawing.Color.RoyalBlue;
            this.btnGallery.BackgroundImage = null;
            this.btnGallery.BorderColor = System.Drawing.Color.Empty;
            this.btnGallery.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Bold);
            this.btnGallery.ForeColor = System.Drawing.Color.AliceBlue;
            this.btnGallery.Location = new System.Drawing.Point(9, 69);
            this.btnGallery.Name = "btnGallery";
            this.btnGallery.SelectedBorderColor = System.Drawing.Color.White;
            this.btnGallery.Size = new System.Drawing.Size(223, 40);
            this.btnGallery.TabIndex = 1;
            this.btnGallery.Text = "Gallery";
            this.btnGallery.Click += new System.EventHandler(this.btnGallery_Click);
            // 
            // btnMessages
            // 
            this.btnMessages.ActiveBorderColor = System.Drawing.Color.Empty;
            this.btnMessages.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.btnMessages.BackColor = System.Drawing.Color.RoyalBlue;
            this.btnMessages.BackgroundImage = null;
            this.btnMessages.BorderColor = System.Drawing.Color.Empty;
            this.btnMessages.Font = new System.Drawing.Font("Tahoma", 11F, System.Drawing.FontStyle.Bold);
            this.btnMessages.ForeColor = System.Drawing.Color.AliceBlue;
            this.btnMessages.Location = new System.Drawing.Point(9, 26);
            this.btnMessages.Name = "btnMessages";
            this.btnMessages.SelectedBorderColor = System.Drawing.Color.White;
            this.btnMessages.Size = new System.Drawing.Size(223, 40);
            this.btnMessages.TabIndex = 0;
            this.btnMessages.Text = "Messages";
            this.btnMessages.Click += new System.EventHandler(this.btnMessages_Click);
            // 
            // mnuHelp
            // 
            this.mnuHelp.Text = "Help";
            this.mnuHelp.Click += new System.EventHandler(this.mnuHelp_Click);
            // 
            // StartMenu
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.btnExit);
            this.Controls.Add(this.btnSettings);
            this.Controls.Add(this.btnCompose);
            this.Controls.Add(this.btnGallery);
            this.Controls.Add(this.btnMessages);
            this.Controls.Add(this.pbBackground);
            this.Menu = this.mainMenu1;
            this.Name = "StartMenu";
            this.Text = "sysaDex Picture Mail";
            this.Load += new System.EventHandler(this.StartMenu_Load);
            this.Closed += new System.EventHandler(this.StartMenu_Closed);
            this.ResumeLayout(false);

        }
        #endregion

    }   //End StartMenu
}
