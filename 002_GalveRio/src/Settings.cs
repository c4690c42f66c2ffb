/*
 * Edits the stored settings: the constructor copies each SettingConfig value into its control and
 * lists the available skins, and Save validates and copies the control values back, applying a new
 * skin at once. Changes to interception or minimizing are only reported as needing a restart.
 * Cancel closes without writing anything, since no value is stored until Save.
 */
using System;
using System.IO;
using System.Windows.Forms;
using sysaDex.Skinning;

namespace GalveRio
{
    /// <summary>
    /// Settings: the picture-mail sign-in, how pictures are sent and saved, text interception and
    /// the skin. Save stores them in SettingConfig; Cancel leaves everything as it was.
    /// </summary>
    public class Settings : Form
    {
        private System.ComponentModel.IContainer components = null;
        private MainMenu mainMenu1;
        private MenuItem mnuSave;
        private MenuItem menuItem1;
        private MenuItem mnuCancel;
        private Label labelPhone;
        private TextBox tbPhone;
        private Label labelPassword;
        private TextBox tbPassword;
        private Label labelResolution;
        private ComboBox cbResolution;
        private Label labelSaveFolder;
        private TextBox tbSaveFolder;
        private CheckBox chkIntercept;
        private CheckBox chkPersistIntercept;
        private CheckBox chkMinimize;
        private Label labelSkin;
        private ComboBox cbSkin;

        /// <summary>
        /// Shows the settings over the owner until they are saved or cancelled.
        /// </summary>
        public static void SettingsDialog(Form owner)
        {
            using (Settings settings = new Settings())
            {
                settings.Owner = owner;
                settings.ShowDialog();
            }
        }

        public Settings()
        {
            InitializeComponent();

            tbPhone.Text = SettingConfig.PhoneNumber;
            tbPassword.Text = SettingConfig.PicturePassword;
            // SendResolution is an index into the four sizes, 0 for Original to 3 for 1024 x 768;
            // a stored value outside that range makes the assignment throw.
            cbResolution.SelectedIndex = SettingConfig.SendResolution;
            tbSaveFolder.Text = SettingConfig.SavePictureLocation;
            chkIntercept.Checked = SettingConfig.EnableIntercept;
            chkPersistIntercept.Checked = SettingConfig.EnablePersistIntercept;
            chkMinimize.Checked = SettingConfig.MinimizeOnStart;
            foreach (string skin in Skin.SkinList)
            {
                cbSkin.Items.Add(skin);
            }
            // When nothing ends up selected here, Save leaves the skin as it is.
            cbSkin.SelectedItem = Skin.DefaultSkin;

            Skin.SetUIColors(this);
        }

        private void mnuSave_Click(object sender, EventArgs e)
        {
            // Interception and minimizing are set up when the program starts.
            bool needsRestart = chkIntercept.Checked != SettingConfig.EnableIntercept ||
                chkPersistIntercept.Checked != SettingConfig.EnablePersistIntercept ||
                chkMinimize.Checked != SettingConfig.MinimizeOnStart;

            // The number is trimmed before formatting; the password next is stored exactly as
            // typed.
            SettingConfig.PhoneNumber = Utility.FormatPhoneNumber(tbPhone.Text.Trim());
            SettingConfig.PicturePassword = tbPassword.Text;
            SettingConfig.SendResolution = cbResolution.SelectedIndex;
            string folder = tbSaveFolder.Text.Trim();
            // A folder gets a trailing separator: "\My Documents" becomes "\My Documents\", while
            // an empty entry stays empty.
            if (folder.Length > 0 && !folder.EndsWith("\\") && !folder.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                folder += Path.DirectorySeparatorChar;
            }
            SettingConfig.SavePictureLocation = folder;
            SettingConfig.EnableIntercept = chkIntercept.Checked;
            SettingConfig.EnablePersistIntercept = chkPersistIntercept.Checked;
            SettingConfig.MinimizeOnStart = chkMinimize.Checked;

            // The skin is only refreshed when a different one was picked.
            if (cbSkin.SelectedItem != null && (string)cbSkin.SelectedItem != Skin.DefaultSkin)
            {
                Skin.DefaultSkin = (string)cbSkin.SelectedItem;
                Skin.RefreshSkin();
            }

            if (needsRestart)
            {
                // The restart notice comes after every value has been stored.
                MessageBox.Show(PdaConstants.enableRestart);
            }
            Close();
        }

        private void mnuCancel_Click(object sender, EventArgs e)
        {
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
        private void InitializeComponent()
        {
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuSave = new System.Windows.Forms.MenuItem();
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.mnuCancel = new System.Windows.Forms.MenuItem();
            this.labelPhone = new System.Windows.Forms.Label();
            this.tbPhone = new System.Windows.Forms.TextBox();
            this.labelPassword = new System.Windows.Forms.Label();
            this.tbPassword = new System.Windows.Forms.TextBox();
            this.labelResolution = new System.Windows.Forms.Label();
            this.cbResolution = new System.Windows.Forms.ComboBox();
            this.labelSaveFolder = new System.Windows.Forms.Label();
            this.tbSaveFolder = new System.Windows.Forms.TextBox();
            this.chkIntercept = new System.Windows.Forms.CheckBox();
            this.chkPersistIntercept = new System.Windows.Forms.CheckBox();
            this.chkMinimize = new System.Windows.Forms.CheckBox();
            this.labelSkin = new System.Windows.Forms.Label();
            this.cbSkin = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuSave);
            this.mainMenu1.MenuItems.Add(this.menuItem1);
            // 
            // mnuSave
            // 
            this.mnuSave.Text = "Save";
            this.mnuSave.Click += new System.EventHandler(this.mnuSave_Click);
            // 
            // menuItem1
            // 
            this.menuItem1.MenuItems.Add(this.mnuCancel);
            this.menuItem1.Text = "Menu";
            // 
            // mnuCancel
            // 
            this.mnuCancel.Text = "Cancel";
            this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);
            // 
            // labelPhone
            // 
            this.labelPhone.Location = new System.Drawing.Point(4, 4);
            this.labelPhone.Name = "labelPhone";
            this.labelPhone.Size = new System.Drawing.Size(100, 20);
            this.labelPhone.Text = "Phone Number:";
            // 
            // tbPhone
            // 
            this.tbPhone.Location = new System.Drawing.Point(106, 2);
            this.tbPhone.Name = "tbPhone";
            this.tbPhone.Size = new System.Drawing.Size(130, 21);
            this.tbPhone.TabIndex = 0;
            // 
            // labelPassword
            // 
            this.labelPassword.Location = new System.Drawing.Point(4, 30);
            this.labelPassword.Name = "labelPassword";
            this.labelPassword.Size = new System.Drawing.Size(100, 20);
            this.labelPassword.Text = "Password:";
            // 
            // tbPassword
            // 
            this.tbPassword.Location = new System.Drawing.Point(106, 28);
            this.tbPassword.Name = "tbPassword";
            this.tbPassword.PasswordChar = '*';
            this.tbPassword.Size = new System.Drawing.Size(130, 21);
            this.tbPassword.TabIndex = 1;
            // 
            // labelResolution
            // 
            this.labelResolution.Location = new System.Drawing.Point(4, 56);
            this.labelResolution.Name = "labelResolution";
            this.labelResolution.Size = new System.Drawing.Size(100, 20);
            this.labelResolution.Text = "Send Size:";
            // 
            // cbResolution
            // 
            this.cbResolution.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbResolution.Items.Add("Original");
            this.cbResolution.Items.Add("320 x 240");
            this.cbResolution.Items.Add("640 x 480");
            this.cbResolution.Items.Add("1024 x 768");
            this.cbResolution.Location = new System.Drawing.Point(106, 54);
            this.cbResolution.Name = "cbResolution";
            this.cbResolution.Size = new System.Drawing.Size(130, 22);
            this.cbResolution.TabIndex = 2;
            // 
            // labelSaveFolder
            // 
            this.labelSaveFolder.Location = new System.Drawing.Point(4, 82);
            this.labelSaveFolder.Name = "labelSaveFolder";
            this.labelSaveFolder.Size = new System.Drawing.Size(232, 18);
            this.labelSaveFolder.Text = "Save Pictures To:";
            // 
            // tbSaveFolder
            // 
            this.tbSaveFolder.Location = new System.Drawing.Point(4, 100);
            this.tbSaveFolder.Name = "tbSaveFolder";
            this.tbSaveFolder.Size = new System.Drawing.Size(232, 21);
            this.tbSaveFolder.TabIndex = 3;
            // 
            // chkIntercept
            // 
            this.chkIntercept.Location = new System.Drawing.Point(4, 128);
            this.chkIntercept.Name = "chkIntercept";
            this.chkIntercept.Size = new System.Drawing.Size(232, 20);
            this.chkIntercept.TabIndex = 4;
            this.chkIntercept.Text = "Intercept Picture Mail texts";
            // 
            // chkPersistIntercept
            // 
            this.chkPersistIntercept.Location = new System.Drawing.Point(4, 152);
            this.chkPersistIntercept.Name = "chkPersistIntercept";
            this.chkPersistIntercept.Size = new System.Drawing.Size(232, 20);
            this.chkPersistIntercept.TabIndex = 5;
            this.chkPersistIntercept.Text = "Keep intercepting when closed";
            // 
            // chkMinimize
            // 
            this.chkMinimize.Location = new System.Drawing.Point(4, 176);
            this.chkMinimize.Name = "chkMinimize";
            this.chkMinimize.Size = new System.Drawing.Size(232, 20);
            this.chkMinimize.TabIndex = 6;
            this.chkMinimize.Text = "Minimize on start";
            // 
            // labelSkin
            // 
            this.labelSkin.Location = new System.Drawing.Point(4, 206);
            this.labelSkin.Name = "labelSkin";
            this.labelSkin.Size = new System.Drawing.Size(100, 20);
            this.labelSkin.Text = "Skin:";
            // 
            // cbSkin
            // 
            this.cbSkin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSkin.Location = new System.Drawing.Point(106, 204);
            this.cbSkin.Name = "cbSkin";
            this.cbSkin.Size = new System.Drawing.Size(130, 22);
            this.cbSkin.TabIndex = 7;
            // 
            // Settings
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.cbSkin);
            this.Controls.Add(this.labelSkin);
            this.Controls.Add(this.chkMinimize);
            this.Controls.Add(this.chkPersistIntercept);
            this.Controls.Add(this.chkIntercept);
            this.Controls.Add(this.tbSaveFolder);
            this.Controls.Add(this.labelSaveFolder);
            this.Controls.Add(this.cbResolution);
            this.Controls.Add(this.labelResolution);
            this.Controls.Add(this.tbPassword);
            this.Controls.Add(this.labelPassword);
            this.Controls.Add(this.tbPhone);
            this.Controls.Add(this.labelPhone);
            this.Menu = this.mainMenu1;
            this.Name = "Settings";
            this.Text = "Settings";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
