/*
 * The main panel's scrolling menu: rows of IKMainMenuItem drawn into a back buffer, moved by drag
 * and fling like KRadioControl, with the same scroll bar indicator. A tap raises OnPickField with
 * the index of the row under the finger. Adding items resets the position unless the caller
 * brackets the adds with BeginUpdate and EndUpdate.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace DaldeTro
{
    public class KMainMenuControl : UserControl
    {
        /// <summary>
        /// Row contract: the control sets Parent and Pressed and calls Render with the row's
        /// rectangle in control coordinates.
        /// </summary>
        public interface IKMainMenuItem
        {
            KMainMenuControl Parent { get; set; }
            bool Pressed { get; set; }
            object Value { get; set; }
            void Render(Graphics g, Rectangle bounds);
        }

        public event PickerEventHandler OnPickField;

        private List<IKMainMenuItem> m_items = new List<IKMainMenuItem>();
        private Rectangle m_Bounds;
        private int m_itemHeight = 60;
        private int m_maxVelocity = 10;
        public int StepVelocity = 1;
        public int ScaleToVGA = 1;
        public Color ScrollBarColor;

        private bool m_updating;
        private Bitmap m_backBufferBitmap;
        private Graphics m_backBuffer;
        private int m_yOffset;
        private int m_oldY;
        private int m_mouseDownY = -1;
        private int m_velocity;
        private int m_timerCount;
        private Timer m_timer = new Timer();

        public KMainMenuControl()
        {
            m_Bounds = new Rectangle(this.Bounds.Left, this.Bounds.Top, this.Bounds.Width, this.Bounds.Height);
            CreateBackBuffer();
            m_timer.Interval = 10;
            m_timer.Tick += new EventHandler(m_timer_Tick);
        }

        protected override void Dispose(bool disposing)
        {
            m_timer.Enabled = false;
            base.Dispose(disposing);
        }

        public int MaxVelocity
        {
            get { return m_maxVelocity; }
            set { m_maxVelocity = value; }
        }

        /// <summary>
        /// Takes the control's current height as the viewport, so set it after the Height.
        /// </summary>
        public int ItemHeight
        {
            get { return m_itemHeight; }
            set
            {
                m_itemHeight = value;
                m_Bounds.Height = this.Height;
                Reset();
            }
        }

        public int ItemWidth
        {
            get { return m_Bounds.Width; }
            set { m_Bounds.Width = value; }
        }

        public void AddItem(IKMainMenuItem item)
        {
            item.Parent = this;
            item.Pressed = false;
            m_items.Add(item);
            Reset();
        }

        public void BeginUpdate()
        {
            m_updating = true;
        }

        public void EndUpdate()
        {
            m_updating = false;
            Reset();
        }

        private void m_timer_Tick(object sender, EventArgs e)
        {
            if (!Capture && m_velocity != 0)
            {
                if (Math.Abs(m_velocity) > StepVelocity)
                {
                    m_yOffset += m_velocity;
                    ClipScrollPosition();
                    if ((++m_timerCount % 10) == 0)
                    {
                        if (m_velocity < -StepVelocity)
                            m_velocity += StepVelocity;
                        else if (m_velocity > StepVelocity)
                            m_velocity -= StepVelocity;
                    }
                }
                else
                {
                    m_velocity = 0;
                }
                Invalidate();
            }
            if (m_velocity == 0)
                m_timer.Enabled = false;
        }

        /// <summary>
        /// Keeps the offset between 0 and the point where the last row meets the bottom of the
        /// viewport; reaching either end stops any fling.
        /// </summary>
        private void ClipScrollPosition()
        {
            int max = Math.Max(0, m_items.Count * m_itemHeight - m_Bounds.Height);
            if (m_yOffset < 0 || m_yOffset > max)
            {
                m_yOffset = m_yOffset < 0 ? 0 : max;
                m_velocity = 0;
                m_timer.Enabled = false;
            }
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        /// <summary>
        /// Draws the rows that meet the viewport, then the scroll indicator when the rows are
        /// taller than the viewport, and copies the buffer to the screen in one draw.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            m_backBuffer.Clear(Parent != null ? Parent.BackColor : BackColor);
            int index = FindIndex(m_Bounds.Top);
            Rectangle itemBounds = ItemBounds(index);
            while (index < m_items.Count && m_Bounds.IntersectsWith(itemBounds))
            {
                m_items[index].Render(m_backBuffer, itemBounds);
                index++;
                itemBounds.Offset(0, m_itemHeight);
            }

            if (m_Bounds.Height < m_items.Count * m_itemHeight)
            {
                float scale = (float)m_Bounds.Height / (float)(m_items.Count * m_itemHeight);
                int height = (int)((m_Bounds.Height - 15 * ScaleToVGA) * scale);
                int top = m_Bounds.Top + 5 * ScaleToVGA + (int)(m_yOffset * scale);
                m_backBuffer.FillRectangle(new SolidBrush(ScrollBarColor), new Rectangle(m_Bounds.Right - 5 * ScaleToVGA, top, 5 * ScaleToVGA, height));
            }

            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Capture = true;
            m_oldY = e.Y;
            m_mouseDownY = e.Y;

            if (MainForm.m_bVibrationON)
            {
                LED led = new LED();
                led.Vibrate(40);
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (e.Button == MouseButtons.Left)
            {
                int speed = m_oldY - e.Y;
                m_velocity = Math.Max(-m_maxVelocity, Math.Min(m_maxVelocity, (speed / 2) * StepVelocity));
                m_yOffset += speed;
                ClipScrollPosition();
                m_oldY = e.Y;
                Invalidate();
            }
        }

        /// <summary>
        /// A move of less than half a row is a tap on the row under the finger; a longer one
        /// starts the fling.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (Math.Abs(e.Y - m_mouseDownY) < m_itemHeight / 2)
            {
                m_velocity = 0;
                int index = FindIndex(e.Y);
                if (index >= 0 && index < m_items.Count && OnPickField != null)
                    OnPickField(index);
            }
            else
            {
                m_timer.Enabled = true;
            }
            m_mouseDownY = -1;
            Capture = false;
            Invalidate();
        }

        private void Reset()
        {
            if (!m_updating)
            {
                m_timer.Enabled = false;
                Capture = false;
                m_velocity = 0;
                m_yOffset = 0;
                CreateBackBuffer();
                Invalidate();
            }
        }

        private void CreateBackBuffer()
        {
            if (m_backBufferBitmap != null)
            {
                m_backBuffer.Dispose();
                m_backBufferBitmap.Dispose();
            }
            m_backBufferBitmap = new Bitmap(Math.Max(1, m_Bounds.Width), Math.Max(1, m_Bounds.Height));
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }

        private Rectangle ItemBounds(int index)
        {
            return new Rectangle(m_Bounds.Left, m_Bounds.Top + m_itemHeight * index - m_yOffset, m_Bounds.Width, m_itemHeight);
        }

        private int FindIndex(int y)
        {
            return (y + m_yOffset - m_Bounds.Top) / m_itemHeight;
        }
    }
}
