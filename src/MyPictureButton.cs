/*
 * A picture used as a button by the options menu and the keypad: the owner swaps Image and sets
 * b_Pressed on touch, and the button draws its text over the picture, in the selected brush while
 * pressed. The text is centred when CenterText is set, else it starts near the left edge.
 */
using System.Drawing;
using System.Windows.Forms;

namespace DaldeTro
{
    public class MyPictureButton : PictureBox
    {
        public int m_ScaleTOVGA = 1;
        public string m_Text;
        public Brush m_BrushNormal;
        public Brush m_BrushSelected;
        public bool b_Pressed;
        public bool CenterText;

        public MyPictureButton()
        {
            SizeMode = PictureBoxSizeMode.StretchImage;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (string.IsNullOrEmpty(m_Text))
                return;

            Brush brush = b_Pressed ? m_BrushSelected : m_BrushNormal;
            if (brush == null)
                brush = Brushes.Black;

            StringFormat format = new StringFormat();
            format.Alignment = CenterText ? StringAlignment.Center : StringAlignment.Near;
            format.LineAlignment = StringAlignment.Center;
            Rectangle rect = ClientRectangle;
            if (!CenterText)
                rect.X += 10 * m_ScaleTOVGA;
            e.Graphics.DrawString(m_Text, new Font("Tahoma", 10, FontStyle.Bold), brush, rect, format);
        }
    }
}
