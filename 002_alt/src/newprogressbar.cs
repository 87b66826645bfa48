/*
 * Paints a progress bar itself: the client area is filled with BackColor and then a ForeColor bar,
 * inset by 2 pixels, is drawn with a width proportional to Value over Maximum.
 */
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
namespace alt
{
    public class NewProgressBar : ProgressBar
    {
        private Color _BorderColor = System.Drawing.Color.Aqua;
        #region "Properties"
        [Description("The border color of ColorProgressBar"), Category("ColorProgressBar")]
        public Color BorderColor
        {
            get { return _BorderColor; }
            set
            {
                _BorderColor = value;
                this.Invalidate();
            }
        }
        #endregion

        public NewProgressBar()
        {
            // Needed so that OnPaint below replaces the native progress bar drawing.
            this.SetStyle(ControlStyles.UserPaint, true);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            Rectangle rectangle = this.ClientRectangle;
            Brush bkColor = new SolidBrush(this.BackColor);
            e.Graphics.FillRectangle(bkColor, this.ClientRectangle);
            Brush color = new SolidBrush(this.ForeColor);
            // Width grows with Value/Maximum; for example a 200 px bar at 50 of 100 gives 96 px.
            // Maximum 0 makes the ratio invalid.
            rectangle.Width = (int)(rectangle.Width * ((double)Value / (double)Maximum)) - 4;
            // Taking 4 off the height leaves a 2 pixel margin above and below the bar, matching
            // the offset of 2 used in the fill.
            rectangle.Height = rectangle.Height - 4;
            e.Graphics.FillRectangle(color, 2, 2, rectangle.Width, rectangle.Height);
            color.Dispose();
            bkColor.Dispose();
        }
    }
}
