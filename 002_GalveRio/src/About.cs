/*
 * Shows the product name, the executing assembly's version and the licence text, coloured by the
 * current skin; the only menu item, OK, closes the dialog.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using sysaDex.Skinning;

namespace GalveRio
{
    /// <summary>
    /// About: the program's name and version and the licence agreement.
    /// </summary>
    public class About : Form
    {
        private System.ComponentModel.IContainer components = null;
        private MainMenu mainMenu1;
        private MenuItem mnuOK;
        private Label lblName;
        private Label lblVersion;
        private TextBox tbEULA;

        public About()
        {
            InitializeComponent();

            lblName.Text = Application.ProductName;
            lblVersion.Text = "Version " + Assembly.GetExecutingAssembly().GetName().Version.ToString();
            // A multiline TextBox breaks lines only at "\r\n", so each bare "\n" in the licence
            // text is widened before display.
            tbEULA.Text = PdaConstants.EULA.Replace("\n", "\r\n");
            Skin.SetUIColors(this);
        }

        private void mnuOK_Click(object sender, EventArgs e)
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
            this.mnuOK = new System.Windows.Forms.MenuItem();
            this.lblName = new System.Windows.Forms.Label();
            this.lblVersion = new System.Windows.Forms.Label();
            this.tbEULA = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.Add(this.mnuOK);
            // 
            // mnuOK
            // 
            this.mnuOK.Text = "OK";
            this.mnuOK.Click += new System.EventHandler(this.mnuOK_Click);
            // 
            // lblName
            // 
            this.lblName.Font = new System.Drawing.Font("Tahoma", 10F, System.Drawing.FontStyle.Bold);
            this.lblName.Location = new System.Drawing.Point(6, 6);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(228, 20);
            // 
            // lblVersion
            // 
            this.lblVersion.Location = new System.Drawing.Point(6, 28);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(228, 20);
            // 
            // tbEULA
            // 
            this.tbEULA.Location = new System.Drawing.Point(6, 52);
            this.tbEULA.Multiline = true;
            this.tbEULA.Name = "tbEULA";
            this.tbEULA.ReadOnly = true;
            this.tbEULA.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.tbEULA.Size = new System.Drawing.Size(228, 210);
            this.tbEULA.TabIndex = 0;
            // 
            // About
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(240, 268);
            this.Controls.Add(this.tbEULA);
            this.Controls.Add(this.lblVersion);
            this.Controls.Add(this.lblName);
            this.Menu = this.mainMenu1;
            this.Name = "About";
            this.Text = "About";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
