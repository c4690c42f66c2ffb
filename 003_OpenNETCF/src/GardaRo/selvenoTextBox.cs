/*
 * Wraps a borderless TextBox inside a UserControl so the control shows a single black underline
 * instead of a full border. Most properties, SelectAll and Undo pass straight through to the inner
 * box. The inner box's focus, key and text events are raised again from the outer control, so
 * callers work with the outer control alone. Paint and Resize keep the inner box as wide as the
 * control and two pixels shorter, which leaves room for the line on the bottom row. Focus given to
 * the outer control is passed on to the inner box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace GardaRo
{
    public partial class selvenoTextBox : UserControl
    {
        public string currentText;

        public delegate void TextChangedHandler(object selvenoTextBox,
              System.EventArgs e);

        public event TextChangedHandler OnTextChange;

        /// <summary>
        /// InitializeComponent must run first because it creates baseTextBox; the next line then
        /// clears the placeholder text that the designer assigns.
        /// </summary>
        public selvenoTextBox()
        {
            InitializeComponent();
            baseTextBox.Text = "";
            
        }

        #region Overides

        /// <summary>
        /// These overrides are the targets of the inner box's forwarded events, so each call raises
        /// the matching GotFocus, LostFocus, KeyUp, KeyDown or KeyPress event on this control.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
        }

        #endregion

        #region Exposed Properties And Methods

        /// <summary>
        /// PasswordChar, MaxLength, TextAlign and the selection members read and write the inner
        /// box directly, and this control keeps no copies of them.
        /// </summary>
        public char PasswordChar
        {
            get
            {
                return baseTextBox.PasswordChar;
            }
            set
            {
                baseTextBox.PasswordChar = value;
            }
        }

        public int TextLength
        {
            get
            {
                return baseTextBox.TextLength;
            }
        }

        public int MaxLength
        {
            get
            {
                return baseTextBox.MaxLength;
            }
            set
            {
                baseTextBox.MaxLength = value;
            }
        }

        public HorizontalAlignment TextAlign
        {
            get
            {
                return baseTextBox.TextAlign;
            }
            set
            {
                baseTextBox.TextAlign = value;
            }
        }

        /// <summary>
        /// Text is overridden so that reading or setting it works on the inner box rather than on
        /// the control's own base text.
        /// </summary>
        public override string Text
        {
            get
            {
                return baseTextBox.Text;
            }
            set
            {
                baseTextBox.Text = value;
            }
        }

        public string SelectedText
        {
            get
            {
                return baseTextBox.SelectedText;
            }
            set
            {
                baseTextBox.SelectedText = value;
            }
        }

        public int SelectionLength
        {
            get
            {
                return baseTextBox.SelectionLength;
            }
            set
            {
                baseTextBox.SelectionLength = value;
            }
        }

        public int Selectionstart
        {
            get
            {
                return baseTextBox.SelectionStart;
            }
            set
            {
                baseTextBox.SelectionStart = value;
            }
        }

        /// <summary>
        /// Because BackColor and ForeColor are overridden to use the inner box, setting them colors
        /// the text area, and this includes the designer's BackColor assignment in
        /// InitializeComponent. Reading them returns the inner box's colors.
        /// </summary>
        public override Color BackColor
        {
            get
            {
                return baseTextBox.BackColor;
            }
            set
            {
                baseTextBox.BackColor = value;
            }
        }

        public override Color ForeColor
        {
            get
            {
                return baseTextBox.ForeColor;
            }
            set
            {
                baseTextBox.ForeColor = value;
            }
        }

        public void SelectAll()
        {
            baseTextBox.SelectAll();
        }

        public bool CanUndo
        {
            get
            {
                return baseTextBox.CanUndo;
            }
        }

        /// <summary>
        /// Focused reports the inner box's state, since focus is moved there whenever this control
        /// receives it.
        /// </summary>
        public override bool Focused
        {
            get
            {
                return baseTextBox.Focused;
            }
        }

        public void Undo()
        {
            baseTextBox.Undo();
        }

        #endregion

        #region - Events -

        /// <summary>
        /// Runs on every repaint: copies this control's font to the inner box, resizes the box,
        /// then draws the underline on the bottom pixel row. With Height 17 the inner box is 15
        /// pixels tall, and the line runs along y = 16 from x 0 to the box's right edge, which
        /// leaves one blank row between them.
        /// </summary>
        private void selvenoTextBox_Paint(object sender, PaintEventArgs e)
        {
            Pen borderPen;
            Graphics g = e.Graphics;

            baseTextBox.Font = this.Font;
            baseTextBox.Height = this.Height - 2;
            baseTextBox.Width = this.Width;

            borderPen = new Pen(Color.Black, 1.0f);
            g.DrawLine(borderPen, 
                baseTextBox.Location.X, 
                (this.Height - 1), 
                (baseTextBox.Location.X + baseTextBox.Width),
                (this.Height - 1));
            // A new pen is created on each paint, so it is disposed here before the next paint
            // creates another.
            borderPen.Dispose();
        }

        private void selvenoTextBox_KeyUp(object sender, KeyEventArgs e)
        {

        }

        /// <summary>
        /// Keeps the same two-pixel gap as Paint, so the inner box fills the width but never covers
        /// the underline row.
        /// </summary>
        private void selvenoTextBox_Resize(object sender, EventArgs e)
        {
            baseTextBox.Width = this.Width;
            baseTextBox.Height = this.Height - 2;
        }

        /// <summary>
        /// This handler and the inner-box handlers below forward to this control's On methods, so
        /// subscribers to this control receive the inner box's events with the same arguments.
        /// </summary>
        private void baseTextBox_GotFocus(object sender, EventArgs e)
        {
            OnGotFocus(e);
        }

        private void baseTextBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            OnKeyPress(e);
        }

        /// <summary>
        /// OnTextChange is raised with this control as the sender, not the inner box; the null
        /// check skips the call when no handler is attached.
        /// </summary>
        private void baseTextBox_TextChanged(object sender, EventArgs e)
        {
            if (OnTextChange != null) 
            { 
                // if event has delegate
                OnTextChange(this, e); // call it and send event data
            }
            
        }
        
        private void baseTextBox_LostFocus(object sender, EventArgs e)
        {
            OnLostFocus(e);
        }

        private void baseTextBox_KeyUp(object sender, KeyEventArgs e)
        {
            OnKeyUp(e);
        }

        private void baseTextBox_KeyDown(object sender, KeyEventArgs e)
        {
            OnKeyDown(e);
        }

        /// <summary>
        /// Passes focus on to the inner box so that keystrokes reach it.
        /// </summary>
        private void selvenoTextBox_GotFocus(object sender, EventArgs e)
        {
            // The check stops a loop: focusing the inner box raises this control's GotFocus again
            // through baseTextBox_GotFocus, and by then the inner box already has focus.
            if (!baseTextBox.Focused)
            {
                baseTextBox.Focus();
            }
        }
        #endregion        

        private void selvenoTextBox_LostFocus(object sender, EventArgs e)
        {

        }




        
    }
}
