/*
 * Implements a vertically scrolling list of self-drawing radio items with touch drag, fling and
 * tap selection. Items render into a private back buffer that OnPaint fills and then copies to the
 * screen, with the list position held in m_yOffset. Mouse move drags the list and records a
 * velocity, and mouse up either selects the tapped item and raises OnPickField or starts a timer
 * that keeps scrolling while slowing down. Adding, removing or clearing items, or changing the
 * item height, calls Reset, which drops the selection and scroll position unless the caller
 * brackets the changes with BeginUpdate and EndUpdate.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.WindowsMobile.PocketOutlook;
using Microsoft.WindowsMobile.PocketOutlook.MessageInterception;

namespace DaldeTro
{
	/// <summary>
	/// Touch list control that keeps its items in m_items, top to bottom, each one m_itemHeight
	/// pixels tall.
	/// </summary>
	public class KRadioControl : UserControl
	{
		#region Public Interfaces
		/// <summary>
		/// Contract for list entries: the control sets Parent and Selected and calls Render with
		/// the item's on-screen rectangle, while the item draws itself.
		/// </summary>
		public interface IKRadioItem
		{
			KRadioControl Parent { get; set; }
			bool Selected { get; set; }
			bool Pressed { get; set; }
			string Text { get; set; }
			object Value { get; set; }
			void Render(Graphics g, Rectangle bounds);
		}

		/// <summary>
		/// Raised on a tap with the index of the item under the finger.
		/// </summary>
		public event PickerEventHandler OnPickField;

		/// <summary>
		/// Raised by Reset, each time the selection has been cleared.
		/// </summary>
		public event EventHandler SelectedItemChanged;
		private List<IKRadioItem> m_items = new List<IKRadioItem>();
		public IKRadioItem this[int index]
		{
			get { return m_items[index]; }
		}
		#endregion

		#region Private Members

		private Bitmap m_backgroundImg;
		/// <summary>
		/// Limit on scroll speed in pixels per timer tick, in both directions.
		/// </summary>
		private int m_maxVelocity = 10;
		/// <summary>
		/// Amount the fling speed drops every tenth tick; it also multiplies the drag speed.
		/// </summary>
		public int StepVelocity = 1;
		public int ScaleToVGA = 1;

		private bool m_Waiting;
		/// <summary>
		/// Viewport copied from the control's bounds when the control is built. Layout,
		/// hit-testing, clipping and the back-buffer size use this copy, not the live size.
		/// </summary>
		private Rectangle m_Bounds;
		private int m_itemHeight = 60;
		/// <summary>
		/// Y position where the current touch began, or -1 when no touch is in progress.
		/// </summary>
		private int m_mouseDownY = -1;
		private Bitmap m_backBufferBitmap = null;
		private Graphics m_backBuffer = null;
		/// <summary>
		/// While true, Reset does nothing, so many list changes cost a single reset at EndUpdate.
		/// </summary>
		private bool m_updating = false;
		public Color TextNormalColor;
		public Color TextSelectedColor;
		public Color ScrollBarColor;
		public string SelectedPhoneNumber;
		public string debug_Text;

		private int startIndex;
		private int m_oldX;
		private int m_oldY;
		/// <summary>
		/// Pixels scrolled from the top of the list. ClipScrollPosition clamps it to between 0 and
		/// Count times m_itemHeight minus the viewport height.
		/// </summary>
		private int m_yOffset;
		private int m_selectedIndex;
		private IKRadioItem m_selectedItem;
		private int m_velocity;
		private System.Windows.Forms.Timer m_timer = new System.Windows.Forms.Timer();
		private int m_timerCount;
		#endregion

		#region Public Properties

		public Bitmap SetBackgroundImage
		{
			set { m_backgroundImg = value; }
		}
		public int SelectedIndex
		{
			get { return m_selectedIndex; }
		}
		public IKRadioItem SelectedItem
		{
			get { return m_selectedItem; }
		}
		public bool Waiting
		{
			get { return m_Waiting; }
			set { m_Waiting = value; }
		}
		public int Count
		{
			get { return m_items.Count; }
		}
		public int MaxVelocity
		{
			get { return m_maxVelocity; }
			set { m_maxVelocity = value; }
		}

		public int ItemHeight
		{
			get { return m_itemHeight; }
			// Takes the control's current height into the viewport, then Reset rebuilds the back
			// buffer at that size and scrolls back to the top.
			set
			{
				m_itemHeight = value;
				m_Bounds.Height = this.Height;
				Reset();
			}
		}
		/// <summary>
		/// Changes only the viewport width; the back buffer keeps its old width until the next
		/// Reset.
		/// </summary>
		public int ItemWidth
		{
			get { return m_Bounds.Width; }
			set { m_Bounds.Width = value; }
		}

		#endregion

		#region Public Methods

		/// <summary>
		/// Sets a 10 ms tick for fling animation; the timer stays off until a fling starts.
		/// </summary>
		public KRadioControl()
		{
			m_Bounds = new Rectangle(this.Bounds.Left, this.Bounds.Top, this.Bounds.Width, this.Bounds.Height);

			CreateBackBuffer();

			m_timer.Interval = 10;
			m_timer.Tick += new EventHandler(m_timer_Tick);
		}

		protected override void Dispose(bool disposing)
		{
			CleanupBackBuffer();
			m_timer.Enabled = false;
			base.Dispose(disposing);
		}

		/// <summary>
		/// The brushes come from the current text colours, so set TextNormalColor and
		/// TextSelectedColor before adding items.
		/// </summary>
		public void AddItem(string text, IImage pressed, IImage icon, IImage radio_on, IImage radio_off)
		{
			KRadioItem newitem = new KRadioItem(this, text, pressed, icon, radio_on, radio_off, "");
			newitem.m_BrushNormal = new SolidBrush(TextNormalColor);
			newitem.m_BrushSelected = new SolidBrush(TextSelectedColor);
			AddItem(newitem);
		}
		/// <summary>
		/// Unless inside BeginUpdate, every add resets the scroll position and clears the
		/// selection.
		/// </summary>
		public void AddItem(IKRadioItem item)
		{
			item.Parent = this;
			item.Selected = false;
			m_items.Add(item);
			Reset();
		}
		public void RemoveItem(IKRadioItem item)
		{
			m_items.Remove(item);
			Reset();
		}
		public void Clear()
		{
			m_items.Clear();
			Reset();
		}
		/// <summary>
		/// Repaints one item only when its rectangle overlaps the viewport.
		/// </summary>
		public void Invalidate(IKRadioItem item)
		{
			Rectangle r = ItemBounds(m_items.IndexOf(item));
			if (m_Bounds.IntersectsWith(r))
			{
				base.Invalidate(r);
			}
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

		/// <summary>
		/// Selects the item at value and scrolls it to the top, then clamps the offset. For
		/// example, with a height of 60, index 3 gives an offset of 180, trimmed to the maximum
		/// offset. An index outside the list throws when the list is accessed.
		/// </summary>
		public void SetIndex(int value)
		{
			for (int i = 0; i < m_items.Count; i++)
			{
				m_items[i].Selected = false;
			}

			m_selectedIndex = value;
			m_selectedItem = m_items[value];
			m_items[value].Selected = true;
			m_yOffset = m_itemHeight * value;
			ClipScrollPosition();
			base.Invalidate();
		}
		#endregion

		#region Event Handlers

		/// <summary>
		/// Fling step: while the finger is up, the list moves by m_velocity each tick, and every
		/// tenth tick the speed drops by StepVelocity. With a speed of 10 and a step of 1, it moves
		/// 10 px per tick for ten ticks, then 9, and so on. Once the speed is no more than
		/// StepVelocity it is set to zero, which stops the movement and turns the timer off.
		/// </summary>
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
						{
							m_velocity += StepVelocity;
						}
						else if (m_velocity > StepVelocity)
						{
							m_velocity -= StepVelocity;
						}
					}
				}
				else
				{
					m_velocity = 0;
				}

				base.Invalidate();
			}

			if (m_velocity == 0)
			{
				m_timer.Enabled = false;
			}
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Clamps the offset; reaching either end also stops any fling. A list no taller than the
		/// viewport stays at 0.
		/// </summary>
		private void ClipScrollPosition()
		{
			if (m_yOffset < 0 || (m_items.Count * m_itemHeight) <= m_Bounds.Height)
			{
				m_yOffset = 0;
				m_velocity = 0;
                m_timer.Enabled = false;
				return;
			}

			if (m_yOffset > (m_items.Count * m_itemHeight) - m_Bounds.Height)
			{
				m_yOffset = (m_items.Count * m_itemHeight) - m_Bounds.Height;
				m_velocity = 0;
                m_timer.Enabled = false;
			}
		}

		/// <summary>
		/// Clamps a velocity to the range from minus m_maxVelocity to plus m_maxVelocity.
		/// </summary>
		private void ClipVelocity(ref int velocity)
		{
			velocity = Math.Min(velocity, m_maxVelocity);
			velocity = Math.Max(velocity, -m_maxVelocity);
		}
		#endregion

		#region Event Overrides

		protected override void OnPaintBackground(PaintEventArgs e)
		{
        }

		/// <summary>
		/// Fills the back buffer with the background, then the items from the one at the viewport
		/// top downward until one falls outside, then the scroll indicator, and finally copies the
		/// buffer to the screen at once.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			if (m_backBuffer != null)
			{
				if (m_backgroundImg != null)
				{
                    Rectangle srcRect = new Rectangle(0, 0, m_Bounds.Width, m_Bounds.Height);
                    Rectangle dstRect = new Rectangle(this.Bounds.Left, this.Bounds.Top, m_Bounds.Width, m_Bounds.Height);
					m_backBuffer.DrawImage(m_backgroundImg, srcRect, dstRect, GraphicsUnit.Pixel);
				}

				startIndex = FindIndex(m_Bounds.Top);
				Rectangle itemBounds = ItemBounds(startIndex);
				while (startIndex < m_items.Count)
				{
					if (!m_Bounds.IntersectsWith(itemBounds))
					{
						break;
					}

					m_items[startIndex].Render(m_backBuffer, itemBounds);

					startIndex++;
					itemBounds.Offset(0, m_itemHeight);
				}

				// draw scroll bar indicator
				if (m_Bounds.Height < m_items.Count * m_itemHeight)
				{
					DrawScrollBarIndicator(m_backBuffer);
				}

				e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
			}
			else
			{
				base.OnPaint(e);
			}
		}

		/// <summary>
		/// Draws a light grey track along the right edge, then the indicator over it.
		/// </summary>
		private void DrawScrollBar(Graphics gx)
		{
			Rectangle scrollBar = new Rectangle(m_Bounds.Right - 7*ScaleToVGA, m_Bounds.Top + 5*ScaleToVGA, 5*ScaleToVGA, m_Bounds.Height - 5*ScaleToVGA);
			gx.FillRectangle(new SolidBrush(Color.LightGray), scrollBar);
			gx.DrawLine(new Pen(Color.LightGray), scrollBar.Left + ScaleToVGA, scrollBar.Top - ScaleToVGA, scrollBar.Right - 2*ScaleToVGA, scrollBar.Top - ScaleToVGA);
			gx.DrawLine(new Pen(Color.LightGray), scrollBar.Left + ScaleToVGA, scrollBar.Bottom, scrollBar.Right - 2*ScaleToVGA, scrollBar.Bottom);

			DrawScrollBarIndicator(gx);
		}

		/// <summary>
		/// Scales the viewport into content space. With a viewport of 300, ten items of 60 (content
		/// 600) and scale 1, the ratio is 0.5, the height is (300 - 15) * 0.5 = 142, and an offset
		/// of 100 places the top at Top + 5 + 50.
		/// </summary>
		private void DrawScrollBarIndicator(Graphics gx)
		{
			int top;
			int height;

			float scale = (float)m_Bounds.Height / (float)(m_items.Count * m_itemHeight);
			height = (int)((m_Bounds.Height - 15 * ScaleToVGA) * scale);
			top = m_Bounds.Top + 5 * ScaleToVGA + (int)(m_yOffset * scale);
			Rectangle rect2 = new Rectangle(m_Bounds.Right - 5 * ScaleToVGA, top, 5 * ScaleToVGA, height);
			using (SolidBrush brush = new SolidBrush(ScrollBarColor))
			using (Pen pen = new Pen(ScrollBarColor))
			{
				gx.FillRectangle(brush, rect2);
				gx.DrawLine(pen, rect2.Left + ScaleToVGA, rect2.Top - 1, rect2.Right - 2, rect2.Top - 1);
				gx.DrawLine(pen, rect2.Left + ScaleToVGA, rect2.Bottom, rect2.Right - 2, rect2.Bottom);
			}
		}

		/// <summary>
		/// Captures the touch so the timer tick pauses any fling, and records the start point used
		/// to tell a tap from a drag.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);

			Capture = true;
			m_oldX = e.X;
			m_oldY = e.Y;
			m_mouseDownY = e.Y;
			base.Invalidate();

			// Gives haptic feedback through LED.Vibrate(40) when the app-wide vibration flag is
			// on.
			if (MainForm.m_bVibrationON)
			{
				LED nLED = new LED();
				nLED.Vibrate(40);
			}
		}

		/// <summary>
		/// Drag: the list follows the finger exactly, while the fling speed is half the step times
		/// StepVelocity. A 12 px move upward gives a speed of 12 and a velocity of 6 times
		/// StepVelocity, clamped to the maximum.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove(e);

			if (e.Button == MouseButtons.Left)
			{
				int speed = m_oldY - e.Y;
				m_velocity = (speed / 2) * StepVelocity;
				ClipVelocity(ref m_velocity);
				m_yOffset = m_yOffset + speed;
				ClipScrollPosition();
				m_oldX = e.X;
				m_oldY = e.Y;
				base.Invalidate();
			}
		}

		/// <summary>
		/// A touch that moves less than half an item height counts as a tap, so under 30 px with
		/// items of 60. A tap selects the item under the finger and stops motion; a longer move
		/// starts the fling timer.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);

			if (Math.Abs(e.Y - m_mouseDownY) < m_itemHeight / 2)
			{
				// A tap below the last item selects nothing.
				int tappedIndex = FindIndex(e.Y);
				if (tappedIndex < m_items.Count)
				{
					m_selectedIndex = tappedIndex;
					if (m_selectedItem != null)
					{
						m_selectedItem.Selected = false;
					}
					m_selectedItem = m_items[m_selectedIndex];
					m_selectedItem.Selected = true;
					if (OnPickField != null)
						OnPickField(m_selectedIndex);
				}

				m_velocity = 0;
			}
			else
			{
				m_timer.Enabled = true;
			}

			m_mouseDownY = -1;
			Capture = false;
			base.Invalidate();
		}
		#endregion

		#region Private Methods

		/// <summary>
		/// Clears the scroll position, the selection and the motion, rebuilds the back buffer at
		/// the viewport size and raises SelectedItemChanged.
		/// </summary>
		private void Reset()
		{
			if (!m_updating)
			{
				m_timer.Enabled = false;
				m_selectedItem = null;
				m_selectedIndex = -1;
				Capture = false;
				m_velocity = 0;
				m_yOffset = 0;
				CreateBackBuffer();
				base.Invalidate();
				if (SelectedItemChanged != null)
					SelectedItemChanged(this, new EventArgs());
			}
		}

		/// <summary>
		/// Disposes the bitmap and its Graphics together, and only when the bitmap exists.
		/// </summary>
		private void CleanupBackBuffer()
		{
			if (m_backBufferBitmap != null)
			{
				m_backBufferBitmap.Dispose();
				m_backBufferBitmap = null;
				m_backBuffer.Dispose();
				m_backBuffer = null;
			}
		}

		/// <summary>
		/// The buffer takes the viewport size, so call this again after the viewport changes.
		/// </summary>
		private void CreateBackBuffer()
		{
			CleanupBackBuffer();
			m_backBufferBitmap = new Bitmap(m_Bounds.Width, m_Bounds.Height);
			m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
		}

		/// <summary>
		/// Replaces the bitmap that OnPaint draws into and copies to the screen, releasing the old
		/// one.
		/// </summary>
		public void SetBackBitmap(Bitmap b)
		{
			CleanupBackBuffer();
			m_backBufferBitmap = b;
			m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
		}

		/// <summary>
		/// The item's top is its list position minus the scroll offset. Index 2 with a height of 60
		/// and an offset of 100 gives a top of 20 relative to the viewport.
		/// </summary>
		private Rectangle ItemBounds(int index)
		{
			int top = m_Bounds.Top + ((m_itemHeight * index) - m_yOffset);
			return new Rectangle(m_Bounds.Left,
                top,
                m_Bounds.Width, 
                m_itemHeight);
		}
		/// <summary>
		/// Inverse of ItemBounds: y 20 with an offset of 100 gives (20 + 100) / 60 = 2. The result
		/// is not checked against Count; OnMouseUp does that.
		/// </summary>
		private int FindIndex(int y)
		{
			return ((y + m_yOffset) - m_Bounds.Top) / m_itemHeight;
		}
		#endregion

		#region Component Designer generated code


		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// KRadioControl
			// 
			this.AutoScaleMode = AutoScaleMode.Inherit;
			this.Name = "KRadioControl";
			this.Click += new System.EventHandler(this.KRadioControl_Click);
			this.ResumeLayout(false);

		}
		#endregion

		private void KRadioControl_Click(object sender, EventArgs e)
		{
		}
	}
}
