namespace GardaRo
{
    partial class selvenoTextBox
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.baseTextBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // baseTextBox
            // 
            this.baseTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.baseTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.baseTextBox.Location = new System.Drawing.Point(0, 0);
            this.baseTextBox.Name = "baseTextBox";
            this.baseTextBox.Size = new System.Drawing.Size(75, 21);
            this.baseTextBox.TabIndex = 0;
            this.baseTextBox.Text = "textBox1";
            this.baseTextBox.TextChanged += new System.EventHandler(this.baseTextBox_TextChanged);
            this.baseTextBox.GotFocus += new System.EventHandler(this.baseTextBox_GotFocus);
            this.baseTextBox.KeyDown += new System.Windows.Forms.KeyEventHandler(this.baseTextBox_KeyDown);
            this.baseTextBox.KeyUp += new System.Windows.Forms.KeyEventHandler(this.baseTextBox_KeyUp);
            this.baseTextBox.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.baseTextBox_KeyPress);
            this.baseTextBox.LostFocus += new System.EventHandler(this.baseTextBox_LostFocus);
            // 
            // selvenoTextBox
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.SystemColors.Window;
            this.Controls.Add(this.baseTextBox);
            this.Name = "selvenoTextBox";
            this.Size = new System.Drawing.Size(78, 17);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.selvenoTextBox_Paint);
            this.GotFocus += new System.EventHandler(this.selvenoTextBox_GotFocus);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.selvenoTextBox_KeyUp);
            this.Resize += new System.EventHandler(this.selvenoTextBox_Resize);
            this.LostFocus += new System.EventHandler(this.selvenoTextBox_LostFocus);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TextBox baseTextBox;
    }
}
