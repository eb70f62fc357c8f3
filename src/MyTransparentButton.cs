/*
 * A button that a panel draws itself into its back buffer and hit-tests by hand. Its place and
 * size are given in QVGA pixels and scaled by ScaleToVGA when read through Bounds. Render draws the
 * down image while pressed, when there is one, else the up image, then the text centred on top.
 * The panel calls MouseReleased when a press ends on the button, which raises ButtonReleased.
 */
using System;
using System.Drawing;

namespace DaldeTro
{
    public class MyTransparentButton
    {
        public enum ButtonType { Save, Cancel, Menu, SIP }

        private int m_X;
        private int m_Y;
        private int m_Width;
        private int m_Height;

        public int ScaleToVGA = 1;
        public IImage ImageUp;
        public IImage ImageDown;
        public string Text1;
        public bool Pressed;
        public ButtonType SetType;

        public event EventHandler ButtonReleased;

        /// <summary>
        /// Place and size in QVGA pixels.
        /// </summary>
        public void Size(int x, int y, int width, int height)
        {
            m_X = x;
            m_Y = y;
            m_Width = width;
            m_Height = height;
        }

        public Rectangle Bounds
        {
            get { return new Rectangle(m_X * ScaleToVGA, m_Y * ScaleToVGA, m_Width * ScaleToVGA, m_Height * ScaleToVGA); }
        }

        public void MouseReleased()
        {
            if (ButtonReleased != null)
                ButtonReleased(this, EventArgs.Empty);
        }

        public void Render(Graphics gx)
        {
            Rectangle bounds = Bounds;
            IImage image = (Pressed && ImageDown != null) ? ImageDown : ImageUp;
            if (image != null)
            {
                // IImage.Draw reads the rectangle as left, top, right, bottom.
                Rectangle rcDest = new Rectangle(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom);
                IntPtr hdc = gx.GetHdc();
                image.Draw(hdc, ref rcDest, IntPtr.Zero);
                gx.ReleaseHdc(hdc);
            }

            if (!String.IsNullOrEmpty(Text1))
            {
                StringFormat format = new StringFormat();
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;
                gx.DrawString(Text1, new Font("Tahoma", 10, FontStyle.Bold), new SolidBrush(Color.White), bounds, format);
            }
        }
    }
}
