/*
 * Draws one row of a touch menu: an optional background image, an optional icon centred on the
 * left, then bold labels with regular-weight parameter values aligned to the right edge of the
 * same line. Layout offsets start at QVGA sizes and are doubled once by the constructor when the
 * parent control is wider than 240 pixels. Render picks the text indent on every call from whether
 * an icon is set, and reuses one StringFormat, resetting its alignment before each string. With
 * Multiline the row is split into two halves, each with a label and a parameter; otherwise one
 * centred line is drawn and the parameter is shortened to fit.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DaldeTro
{
    public class KMainMenuItem : KMainMenuControl.IKMainMenuItem
    {
        #region Private Member
        private StringFormat m_stringFormat = new StringFormat();
        private Font m_FontBold;
        private Font m_FontRegular;
        /// <summary>
        /// Both brushes are public and assigned by the owner; the constructors leave them null, so
        /// they must be set before Render draws any text.
        /// </summary>
        public Brush m_TextParamColor;
        public Brush m_TextColor;

        private KMainMenuControl m_parent;
        private int c_OFFSET_TEXT_WITH_ICON = 42;
        private int c_OFFSET_TEXT_NO_ICON = 10;
        /// <summary>
        /// Not scaled in SetToVGA, because Render overwrites it on every call with one of the two
        /// already scaled text offsets.
        /// </summary>
        private int c_OFFSET_TEXT_POS_X;
        private int c_OFFSET_TEXT_POS_Y = 3;
        private int c_OFFSET_ICON_X = 5;
        private int c_OFFSET_RADIO_X = 25;
        private int c_OFFSET_MARGIN_SX = 25;

        private int c_ICON_WIDTH = 22;
        private int c_ICON_HEIGHT = 23;
        private int c_RADIO_WIDTH = 12;
        private int c_RADIO_HEIGHT = 12;

        private string m_Text1;
        private string m_Text2;
        private string m_Param1;
        private string m_Param2;
        private bool b_Multiline;

        private IImage m_ImgNormal;
        private IImage m_ImgPressed;
        private IImage m_ImgIcon;

        private Bitmap m_BackgroundControl;

        private object m_value;

        private bool m_pressed;
        #endregion
        #region Public Properties
        public bool Multiline
        {
            get { return this.b_Multiline; }
            set { this.b_Multiline = value; }
        }
        public bool Pressed
        {
            get { return m_pressed; }
            set { m_pressed = value; }
        }

        public string Text1
        {
            get { return this.m_Text1; }
            set { this.m_Text1 = value; }
        }

        public string Text2
        {
            get { return this.m_Text2; }
            set { this.m_Text2 = value; }
        }

        public string Param1
        {
            get { return this.m_Param1; }
            set { this.m_Param1 = value; }
        }

        public string Param2
        {
            get { return this.m_Param2; }
            set {this.m_Param2 = value; }
        }

        public IImage ImgNormal
        {
            get { return m_ImgNormal; }
            set { m_ImgNormal = value; }
        }

        public IImage ImgPressed
        {
            get { return m_ImgPressed; }
            set { m_ImgPressed = value; }
        }

        public IImage ImgIcon
        {
            get { return m_ImgIcon; }
            set { m_ImgIcon = value; }
        }

        public object Value
        {
            get { return m_value; }
            set { m_value = value; }
        }

        public KMainMenuControl Parent
        {
            get { return m_parent; }
            set { m_parent = value; }
        }
        #endregion

        public KMainMenuItem(KMainMenuControl parent)
        {
            m_FontBold = new Font("Tahoma", 10, FontStyle.Bold);
            m_FontRegular = new Font("Tahoma", 10, FontStyle.Regular);
            SetToVGA(parent);
            
        }

        public KMainMenuItem(KMainMenuControl parent, 
            string text, IImage pressed, 
            IImage icon, IImage radio_on, 
            IImage radio_off, object value)
        {
            m_parent = parent;
            m_Text1 = text;
            m_ImgPressed = pressed;
            m_ImgIcon = icon;

            m_value = value;

            m_FontBold = new Font("Tahoma", 10, FontStyle.Bold);
            m_FontRegular = new Font("Tahoma", 10, FontStyle.Regular);

            SetToVGA(parent);
        }

        /// <summary>
        /// Doubles each offset and size once when the parent is wider than 240 pixels, for example
        /// the icon indent from 5 to 10 and the text indent from 42 to 84; a second call would
        /// double them again, so only the constructors call it.
        /// </summary>
        private void SetToVGA(KMainMenuControl parent)
        {
            if (parent.Size.Width > 240)
            {
                c_OFFSET_TEXT_WITH_ICON *= 2;
                c_OFFSET_TEXT_NO_ICON *= 2;
                c_OFFSET_ICON_X *= 2;
                c_OFFSET_RADIO_X *= 2;
                c_OFFSET_TEXT_POS_Y *= 2;
                c_OFFSET_MARGIN_SX *= 2;

                c_ICON_WIDTH *= 2;
                c_ICON_HEIGHT *= 2;
                c_RADIO_WIDTH *= 2;
                c_RADIO_HEIGHT *= 2;
            }
        }

        /// <summary>
        /// Works in two passes: images through a native device context first, then strings through
        /// the Graphics object.
        /// </summary>
        public void Render(Graphics gx, Rectangle bounds)
        {
            IntPtr hdc = gx.GetHdc();
            Rectangle rText;

            if (m_ImgNormal != null)
            {
                // The Rectangle is filled as left, top, right, bottom, because IImage.Draw reads
                // its four integers as edges rather than as a position and size.
                rText = new Rectangle(bounds.Left, bounds.Top, bounds.Left + bounds.Width, bounds.Top + bounds.Height);
                m_ImgNormal.Draw(hdc, ref rText, IntPtr.Zero);
            }

            if (m_ImgIcon != null)
            {
                // Centres the icon vertically: a 40-pixel row and a 23-pixel icon give a start 8
                // pixels below the top.
                int y_pos = bounds.Top + (bounds.Height - c_ICON_HEIGHT) / 2;
                rText = new Rectangle(bounds.Left + c_OFFSET_ICON_X, y_pos, bounds.Left + c_OFFSET_ICON_X + c_ICON_WIDTH, y_pos + c_ICON_HEIGHT);
                m_ImgIcon.Draw(hdc, ref rText, IntPtr.Zero);
                c_OFFSET_TEXT_POS_X = c_OFFSET_TEXT_WITH_ICON;
            }
            else
            {
                c_OFFSET_TEXT_POS_X = c_OFFSET_TEXT_NO_ICON;
            }


            // The device context is released before any DrawString call on the same Graphics.
            gx.ReleaseHdc(hdc);

            if (b_Multiline)
            {
                m_stringFormat.Alignment = StringAlignment.Near;
                m_stringFormat.LineAlignment = StringAlignment.Center;
                // Upper half of a two-line row: with bounds at top 0 and height 60 at QVGA, this
                // rectangle starts at y 3 and is 30 pixels high.
                rText = new Rectangle(
                            bounds.Left + c_OFFSET_TEXT_POS_X,
                            bounds.Top + c_OFFSET_TEXT_POS_Y,
                            bounds.Width - c_OFFSET_MARGIN_SX,
                            bounds.Height / 2);

                if (!String.IsNullOrEmpty(m_Text1))
                {
                    gx.DrawString(m_Text1,
                        m_FontBold,
                        m_TextColor,
                        rText,
                        m_stringFormat);
                }

                // Param1 uses the same rectangle as Text1 but is aligned Far, so it sits at the
                // right end of the same line.
                m_stringFormat.Alignment = StringAlignment.Far;
                m_stringFormat.LineAlignment = StringAlignment.Center;
                if (!String.IsNullOrEmpty(m_Param1))
                {
                    gx.DrawString(m_Param1,
                        m_FontRegular,
                        m_TextParamColor,
                        rText,
                        m_stringFormat);
                }

                // The shared StringFormat still holds Far from Param1, so Near must be restored
                // before Text2 is drawn.
                m_stringFormat.Alignment = StringAlignment.Near;
                m_stringFormat.LineAlignment = StringAlignment.Center;

                // Moves the rectangle to the lower half without changing its size; with the
                // numbers above the second line starts at y 27.
                rText.Location = new Point(
                                bounds.Left + c_OFFSET_TEXT_POS_X,
                                bounds.Top + (bounds.Height / 2) - c_OFFSET_TEXT_POS_Y);

                if (!String.IsNullOrEmpty(m_Text2))
                {
                    gx.DrawString(m_Text2,
                        m_FontBold,
                        m_TextColor,
                        rText,
                        m_stringFormat);
                }

                m_stringFormat.Alignment = StringAlignment.Far;
                m_stringFormat.LineAlignment = StringAlignment.Center;
                if (!String.IsNullOrEmpty(m_Param2))
                {
                    gx.DrawString(m_Param2,
                        m_FontRegular,
                        m_TextParamColor,
                        rText,
                        m_stringFormat);
                }
            }
            else
            {
                rText = new Rectangle(
                                   bounds.Left + c_OFFSET_TEXT_POS_X,
                                   bounds.Top,
                                   bounds.Width - c_OFFSET_MARGIN_SX,
                                   bounds.Height);

                m_stringFormat.Alignment = StringAlignment.Near;
                m_stringFormat.LineAlignment = StringAlignment.Center;

                if (!String.IsNullOrEmpty(m_Text1))
                {
                    gx.DrawString(m_Text1,
                    m_FontBold,
                    m_TextColor,
                    rText,
                    m_stringFormat);
                }

                m_stringFormat.Alignment = StringAlignment.Far;
                m_stringFormat.LineAlignment = StringAlignment.Center;
                if (!String.IsNullOrEmpty(m_Param1))
                {

					// Only the single-line layout shortens Param1; the two-line layout draws both
					// parameters at full length.
					gx.DrawString(SetMaxDimText(gx, rText.Width, m_Param1, m_FontRegular),
						m_FontRegular,
						m_TextParamColor, 
						rText,						
						m_stringFormat);
                }
            }
            
        }

        /// <summary>
        /// Returns the text unchanged when it measures narrower than half of maxWidth; otherwise
        /// builds a prefix one character at a time until it reaches that half and appends "...".
        /// With maxWidth 201 the limit is 100, since the division is on integers.
        /// </summary>
        string SetMaxDimText(Graphics gx, int maxWidth, string text, Font font)
        {
            // restituisce il valore opppure lo tronca
            SizeF CurrentSize = gx.MeasureString(text, font);
            string Title = "";

            if (CurrentSize.Width >= (maxWidth / 2))
            {
                for (int counter = 0; counter < text.Length; counter++)
                {

                    Title = Title + text[counter].ToString();
                    CurrentSize = gx.MeasureString(Title , font);

                    if (CurrentSize.Width >= (maxWidth / 2))
                    {
                        Title = Title + "...";
                        break;
                    }
                }
            }
            else
            {
                Title = text;
            }

            // When the cut falls on the last character, adding "..." makes the result wider than
            // the original text, so the full text is returned instead.
            CurrentSize = gx.MeasureString(Title, font);
            if (CurrentSize.Width >= gx.MeasureString(text, font).Width)
            {
                return text;
            }

            return Title;
        }
    }
}
