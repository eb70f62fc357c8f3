/*
 * One row of KRadioControl: the pressed bar behind a selected row, the icon on the left, the radio
 * image for its state on the right and the text in the brush for its state. Offsets start at QVGA
 * sizes and are doubled once by the constructor when the parent is wider than 240 pixels.
 */
using System;
using System.Drawing;

namespace DaldeTro
{
    public class KRadioItem : KRadioControl.IKRadioItem
    {
        private StringFormat m_stringFormat = new StringFormat();
        private Font m_Font;
        /// <summary>
        /// Set by KRadioControl.AddItem from the list's text colours.
        /// </summary>
        public Brush m_BrushNormal;
        public Brush m_BrushSelected;

        private KRadioControl m_parent;
        private int c_OFFSET_TEXT_WITH_ICON = 42;
        private int c_OFFSET_ICON_X = 5;
        private int c_OFFSET_RADIO_X = 25;
        private int c_ICON_WIDTH = 22;
        private int c_ICON_HEIGHT = 23;
        private int c_RADIO_WIDTH = 12;
        private int c_RADIO_HEIGHT = 12;

        private string m_Text;
        private IImage m_ImgPressed;
        private IImage m_ImgIcon;
        private IImage m_ImgRadioOn;
        private IImage m_ImgRadioOff;
        private object m_value;
        private bool m_selected;
        private bool m_pressed;

        public KRadioItem(KRadioControl parent, string text, IImage pressed, IImage icon, IImage radio_on, IImage radio_off, object value)
        {
            m_parent = parent;
            m_Text = text;
            m_ImgPressed = pressed;
            m_ImgIcon = icon;
            m_ImgRadioOn = radio_on;
            m_ImgRadioOff = radio_off;
            m_value = value;
            m_Font = new Font("Tahoma", 10, FontStyle.Bold);
            m_stringFormat.Alignment = StringAlignment.Near;
            m_stringFormat.LineAlignment = StringAlignment.Center;

            if (parent.Size.Width > 240)
            {
                c_OFFSET_TEXT_WITH_ICON *= 2;
                c_OFFSET_ICON_X *= 2;
                c_OFFSET_RADIO_X *= 2;
                c_ICON_WIDTH *= 2;
                c_ICON_HEIGHT *= 2;
                c_RADIO_WIDTH *= 2;
                c_RADIO_HEIGHT *= 2;
            }
        }

        public KRadioControl Parent
        {
            get { return m_parent; }
            set { m_parent = value; }
        }

        public bool Selected
        {
            get { return m_selected; }
            set { m_selected = value; }
        }

        public bool Pressed
        {
            get { return m_pressed; }
            set { m_pressed = value; }
        }

        public string Text
        {
            get { return m_Text; }
            set { m_Text = value; }
        }

        public object Value
        {
            get { return m_value; }
            set { m_value = value; }
        }

        /// <summary>
        /// Images go through a device context first, which is released before the text is drawn.
        /// IImage.Draw reads its rectangle as left, top, right, bottom.
        /// </summary>
        public void Render(Graphics gx, Rectangle bounds)
        {
            IntPtr hdc = gx.GetHdc();
            Rectangle rc;

            if (m_selected && m_ImgPressed != null)
            {
                rc = new Rectangle(bounds.Left, bounds.Top, bounds.Right, bounds.Bottom);
                m_ImgPressed.Draw(hdc, ref rc, IntPtr.Zero);
            }

            if (m_ImgIcon != null)
            {
                int y_icon = bounds.Top + (bounds.Height - c_ICON_HEIGHT) / 2;
                rc = new Rectangle(bounds.Left + c_OFFSET_ICON_X, y_icon, bounds.Left + c_OFFSET_ICON_X + c_ICON_WIDTH, y_icon + c_ICON_HEIGHT);
                m_ImgIcon.Draw(hdc, ref rc, IntPtr.Zero);
            }

            IImage radio = m_selected ? m_ImgRadioOn : m_ImgRadioOff;
            if (radio != null)
            {
                int y_radio = bounds.Top + (bounds.Height - c_RADIO_HEIGHT) / 2;
                rc = new Rectangle(bounds.Right - c_OFFSET_RADIO_X, y_radio, bounds.Right - c_OFFSET_RADIO_X + c_RADIO_WIDTH, y_radio + c_RADIO_HEIGHT);
                radio.Draw(hdc, ref rc, IntPtr.Zero);
            }

            gx.ReleaseHdc(hdc);

            if (!String.IsNullOrEmpty(m_Text))
            {
                Rectangle rText = new Rectangle(bounds.Left + c_OFFSET_TEXT_WITH_ICON, bounds.Top,
                    bounds.Width - c_OFFSET_TEXT_WITH_ICON - c_OFFSET_RADIO_X, bounds.Height);
                gx.DrawString(m_Text, m_Font, m_selected ? m_BrushSelected : m_BrushNormal, rText, m_stringFormat);
            }
        }
    }
}
