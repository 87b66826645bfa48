/*
 * Draws a date picker by hand: the whole client area is filled with BackColor, or with
 * BackDisabledColor while the control is disabled, the current Text is drawn over it, and a
 * combo-box drop-down button is rendered at the right edge in the matching normal or disabled
 * state.
 */
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
namespace alt
{
    public class BCDateTimePicker : DateTimePicker
    {
        private Color _backDisabledColor;

        public BCDateTimePicker()
        {
            // UserPaint makes Windows Forms send painting to OnPaint below; without it the native
            // control draws itself and the custom colours never appear.
            this.SetStyle(ControlStyles.UserPaint, true);
            _backDisabledColor = System.Drawing.Color.FromKnownColor(KnownColor.Control);
        }

        [Browsable(true)]
        public override Color BackColor
        {
            get { return base.BackColor; }
            set { base.BackColor = value; }
        }

        [Category("Appearance")]
        [Browsable(true)]
        [Description("The background color of the component when disabled")]
        public Color BackDisabledColor
        {
            get { return _backDisabledColor; }
            set { _backDisabledColor = value; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // The paint target is used, so a buffer or an image gets the drawing too.
            Graphics g = e.Graphics;
            // The button sits in a fixed 17 by 16 pixel box against the right edge, so a control
            // 120 pixels wide places it at x = 103.
            Rectangle dropDownRect = new Rectangle(this.ClientRectangle.Width - 17, 0, 17, 16);
            Brush backgroundBrush;

            System.Windows.Forms.VisualStyles.ComboBoxState comboBoxState;

            // The enabled state picks both the fill colour and the button state, so the two always
            // change together.
            if (this.Enabled)
            {
                backgroundBrush = new SolidBrush(this.BackColor);
                comboBoxState = System.Windows.Forms.VisualStyles.ComboBoxState.Normal;
            }
            else
            {
                backgroundBrush = new SolidBrush(_backDisabledColor);
                comboBoxState = System.Windows.Forms.VisualStyles.ComboBoxState.Disabled;
            }

            g.FillRectangle(backgroundBrush, 0, 0, this.ClientRectangle.Width, this.ClientRectangle.Height);

            backgroundBrush.Dispose();

            backgroundBrush = new SolidBrush(this.CalendarForeColor);
            // The text uses CalendarForeColor rather than ForeColor and starts two pixels below
            // the top edge.
            g.DrawString(this.Text, this.Font, backgroundBrush, 0, 2);

            System.Windows.Forms.ComboBoxRenderer.DrawDropDownButton(g, dropDownRect, comboBoxState);

            backgroundBrush.Dispose();
        }
    }
}
