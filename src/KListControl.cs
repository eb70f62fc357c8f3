/*
 * Scrolls a fixed five-row window over a list of IKListItem rows, tracking one vertical pixel
 * offset, m_yOffset, that every other step reads. Dragging moves the offset directly and records a
 * velocity from the last move. Releasing after a long drag starts a 10 ms timer that carries that
 * velocity, slows it, then brakes in small steps onto a row boundary, while a short press instead
 * selects the row under the finger. Each stop passes through UpdateIndex, which sets ListIndex and
 * raises OnPick. Painting composes the background image and the visible rows in an off-screen
 * bitmap and copies it to the screen in one draw.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

namespace DaldeTro
{
    public class KListControl : System.Windows.Forms.UserControl
    {
        //
        // public interfaces
        //

        public interface IKListItem
        {
            /// <summary>
            /// Set by AddItem to the list that owns the row; renderers read font, colours and
            /// Enabled from it.
            /// </summary>
            KListControl Parent { get; set; }
            bool Selected { get; set; }
            string Text { get; set; }
            object Value { get; set; }

            /// <summary>
            /// Called for each visible row on every paint with the row's rectangle in control
            /// coordinates, which may lie partly above or below the window while scrolling.
            /// </summary>
            void Render(Graphics g, Rectangle bounds);
        }



        //
        // public method
        //
        public KListControl ()
            : base ()
        {
            // The visible area is copied from Bounds once here and afterwards changes only through
            // ItemHeight and ItemWidth, not when the control is resized.
            this.m_Bounds = new Rectangle(Bounds.Left, Bounds.Top, Bounds.Width, Bounds.Height);
           
            // The back buffer is sized from m_Bounds and must exist before the first paint; Reset
            // rebuilds it after size changes.
            CreateBackBuffer();
            // Ticks every 10 ms but stays disabled until a drag is released, and is switched off
            // again once scrolling stops or hits an end.
            m_timer.Interval = 10;
            m_timer.Tick    += new EventHandler(m_timer_Tick);
        }

        protected override void Dispose(bool disposing)
        {
            // Releases the buffer bitmap and its Graphics and stops the timer so no further tick
            // reaches the disposed buffer.
            CleanupBackBuffer();
            m_timer.Enabled = false;
            m_timer.Dispose();
            base.Dispose(disposing);
        }
        public event EventHandler SelectedItemChanged;
        public event EventHandler SelectedItemClicked;
        /// <summary>
        /// Raised from UpdateIndex whenever the scroll settles on a row or clamps at an end, with
        /// an empty string; ListIndex already holds the new value when it fires.
        /// </summary>
        public event PickerEventHandler OnPick;
        public IKListItem	this[int index]                                                                { get { return m_items[index]; } }
        public int          SelectedIndex                                                                  { get { return m_selectedIndex; } }
        public IKListItem   SelectedItem                                                                   { get { return m_selectedItem; } }
        public int          Count                                                                          { get { return m_items.Count; } }
        /// <summary>
        /// Limits the drag velocity in pixels per tick in both directions; with the default 10 a
        /// fling moves at most 10 pixels every 10 ms.
        /// </summary>
        public int          MaxVelocity                                                                    { get { return m_maxVelocity; } set { m_maxVelocity = value; } }
        public int          ItemHeight                                                                     
        { 
            get                                                                                                  
            { 
                return m_itemHeight;                                                                             
            } 
            set                                                                                                  
            { 
                m_itemHeight = value;                                                                            
                // The window is always five rows tall, so the default 60 gives 300 pixels; Reset
                // then rebuilds the back buffer at this size and scrolls to the top.
                this.m_Bounds.Height = value*5;                                                                  
                Reset(); 
            }
        }
        /// <summary>
        /// Changes the width used for drawing and bounds checks, but the back buffer keeps its old
        /// width until the next Reset, so set this before ItemHeight or adding items.
        /// </summary>
        public int          ItemWidth                                                                      { get { return m_Bounds.Width; } set { m_Bounds.Width = value; } }
        /// <summary>
        /// Stretched over the whole visible area on every paint, so it must be set before the
        /// control first paints.
        /// </summary>
        public Bitmap SetBgImage { set { m_backgroundImg = value; } }
        public void			AddItem(string text)                                                           
        { 
            // Plain text entries carry an empty string as their value.
            KListItem newItem = new KListItem(this, text, "");                                                   
            AddItem(newItem); 
        }
        public void			AddItem(string text, object value)                                              
        { 
            KListItem newItem = new KListItem(this, text, value);                                                
            AddItem(newItem); 
        }
        public void			AddItem(IKListItem item)                                                       
        { 
            // The list takes over the item: its parent is pointed here and any selection flag it
            // carried is cleared.
            item.Parent = this;                                                                                  
            item.Selected = false;                                                                               
            // Each add scrolls back to the top and clears the selection unless inside BeginUpdate
            // and EndUpdate, so wrap bulk loads in that pair.
            m_items.Add(item); Reset(); 
        }
        public void			RemoveItem(IKListItem item)                                                    
        { 
            // Removing any item, selected or not, clears the current selection through Reset.
            m_items.Remove(item); 
            Reset(); 
        }
        public void			Clear()                                                                        
        { 
            m_items.Clear(); 
            Reset(); 
        }
        public void			Invalidate(IKListItem item)                                                    
        {
            // The rectangle follows the current scroll offset, so only a row now on screen is
            // repainted.
            Rectangle rect = ItemBounds(m_items.IndexOf(item));
            if (m_Bounds.IntersectsWith(rect))
            {
                Invalidate(rect);
            }
        }
        public void			BeginUpdate()                                                                  
        { 
            // While set, Reset does nothing; the flag is a plain bool, so nested pairs end at the
            // first EndUpdate.
            m_updating = true; 
        }
        public void			EndUpdate()                                                                    
        { 
            m_updating = false; 
            // One Reset applies all batched changes and raises SelectedItemChanged once.
            Reset(); 
        }
        private bool		m_updating;
        private Bitmap		m_backBufferBitmap;
        private Graphics	m_backBuffer;
        private Bitmap      m_backgroundImg;
        public string       debug_Text;
        public void			SetIndex(int value)                                                            
        {
            // Puts row value at the top of the window; value 2 with 60 pixel rows gives offset
            // 120.
            m_yOffset = m_itemHeight * (value);
            // Clamping here can stop the timer and raise OnPick.
            ClipScrollPosition();
            Invalidate();
            // Same numbering UpdateIndex gives for a settled offset: one more than the top row's
            // index.
            ListIndex = (value + 1);
        }
        private int			startIndex;
        public int			ListIndex;
        private List<IKListItem> m_items = new List<IKListItem>();
        private void		UpdateIndex()                                                                  
        {
            // Looks up the row at y equal to three row heights; with Top 0, 60 pixel rows and
            // offset 120 that is (180 + 120) / 60 = 5, so ListIndex becomes 3, matching
            // SetIndex(2).
            int idx = FindIndex((m_itemHeight * 3));
            ListIndex = idx - 2;
            if (OnPick != null)
                OnPick("");
        }

        //
        // private methods
        //

        // timer event handler for updating position
        private void m_timer_Tick (object sender, System.EventArgs e)
        {
            // Motion runs only after release; while the finger is down OnMouseMove moves the list
            // itself.
            if (!this.Capture)
            {
                // Above the step speed the list glides; at or below it, zero included, the brake
                // takes over and snaps to a row.
                if (Math.Abs(m_velocity) > this.StepVelocity)
                {
                    m_yOffset += m_velocity;
                    ClipScrollPosition ();

                    // The counter is never reset, so the first slowdown of a new fling can come
                    // early; after that the speed drops by StepVelocity every tenth tick, e.g.
                    // speed 10 with step 1 moves 10 pixels for ten ticks, then 9.
                    if (++m_timerCount % 10 == 0)
                    {
                        if (m_velocity < -this.StepVelocity)
                        {
                            m_velocity += this.StepVelocity;
                        }
                        else if (m_velocity > this.StepVelocity)
                        {
                            m_velocity -= this.StepVelocity;
                        }
                    }
                }
                else
                {
                    BrakeVelocity();
                }

                Invalidate ();
            }
        }

        private int  rest;	//	対象となる項目の Ｙ座標
        int  brakeStep;		//	毎回移動する値
        int  dec;			//	[ rest ] が多ければ、残りを減算にする
        private bool b_BrakeVelocity = false;
        /// <summary>
        /// Steps the offset each tick toward the nearer row boundary. The first call after a
        /// release fixes the distance past the last boundary and the direction; later calls only
        /// step until that distance leaves the row, then the timer stops and AdjustPosition settles
        /// exactly. With 60 pixel rows and offset 130, rest is 10, the nearer side, so the step is
        /// -1 and ten ticks later the offset is 120; at 170 rest is 50, so it steps +1 to 180.
        /// </summary>
        private void BrakeVelocity ()
        {
            if( ! b_BrakeVelocity ){
                rest = m_yOffset % m_itemHeight;
                dec = Math.Min( rest, m_itemHeight - rest );

                // A step of 2 can overshoot an odd distance by one pixel, e.g. offset 121 ends at
                // 119, which AdjustPosition rounds back to 120.
                if( this.StepVelocity> 2 )
                    brakeStep = 2;
                else
                    brakeStep = 1;

                // Equal distances, such as 30 in a 60 pixel row, go back toward the earlier row.
                if ( rest == dec )
                    brakeStep = -brakeStep;
                b_BrakeVelocity = true;
            }
            rest += brakeStep;
            m_yOffset += brakeStep;

            if (rest <= 0 || rest >= m_itemHeight)
            {
                m_velocity      = 0;
                m_timer.Enabled = false;
                AdjustPosition ();
            }
        }

        private void AdjustPosition()
        {
            // Rounds to the nearest row: with 60 pixel rows 145 (remainder 25) goes to 120 and 155
            // (remainder 35) to 180; exactly half rounds down.
            int rem = m_yOffset % m_itemHeight;

            if (rem > m_itemHeight / 2)
            {
                m_yOffset += m_itemHeight - rem;
            }
            else
            {
                m_yOffset -= rem;
            }

            // Every tap and brake ends here, so OnPick follows each settle.
            UpdateIndex();
		}

        /// <summary>
        /// Keeps the offset between 0 and the point where the last row meets the bottom of the
        /// window, e.g. 20 rows of 60 pixels in 300 allow up to 900; a list no taller than the
        /// window stays at 0. Hitting either end, even mid-drag, stops all motion and reports via
        /// UpdateIndex.
        /// </summary>
        private void ClipScrollPosition ()
        {
            if (m_yOffset < 0 || m_items.Count * m_itemHeight <= m_Bounds.Height)
            {
                m_yOffset       = 0;
                m_velocity      = 0;
                UpdateIndex ();
                m_timer.Enabled = false;
            }
            else if (m_yOffset > m_items.Count * m_itemHeight - m_Bounds.Height)
            {
                m_yOffset       = m_items.Count * m_itemHeight - m_Bounds.Height;
                m_velocity      = 0;
                UpdateIndex ();
                m_timer.Enabled = false;
            }
        }

        private void ClipVelocity (ref int velocity)
        {
            velocity = Math.Min (velocity, m_maxVelocity);
            velocity = Math.Max (velocity, -m_maxVelocity);
        }

        protected override void OnPaintBackground (PaintEventArgs e)
        {
            // All drawing goes through the back buffer, so skipping the erase avoids a blank flash
            // before each frame.
            return; // override default WM_ERASEBACKGROUND handling
        }

        protected override void OnPaint (PaintEventArgs e)
        {
            // if we have a back buffer, draw to it, otherwise try the default OnPaint method
            if (m_backBuffer != null)
            {
                // The buffer is redrawn in full on every paint, even when only one row was
                // invalidated.
                RenderControl (m_backBuffer);

                // draw back buffer to control 
                e.Graphics.DrawImage (m_backBufferBitmap, 0, 0);
            }
            else
            {
                base.OnPaint (e);
            }
        }
        // draw control content 
        public void RenderControl(Graphics gx)
        {
            // The scaled background covers the previous frame, so the buffer is never cleared
            // separately.
            gx.DrawImage( 
                m_backgroundImg   
              , new Rectangle(0, 0,m_Bounds.Width, m_Bounds.Height)
              , new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height)
              , GraphicsUnit.Pixel 
            );           

            // Starts at the row containing the top edge, which may be partly hidden; with Top 0,
            // offset 90 and 60 pixel rows this is row 1 drawn from y -30.
            startIndex = FindIndex(m_Bounds.Top);        
            Rectangle  rect  = ItemBounds (startIndex);

            while (startIndex < m_items.Count)
            {
                // Stops at the first row wholly below the window or at the end of the list.
                if (!m_Bounds.IntersectsWith(rect))
                    break;
                
                m_items [startIndex].Render (gx, rect);

                ++startIndex;
                rect.Offset (0, m_itemHeight);
            }
        }
        
        #region Mouse event override
        protected override void OnMouseDown (MouseEventArgs e)
        {
		    base.OnMouseDown (e);
            // Capture keeps the timer tick idle while the finger is down.
            this.Capture    = true;
            m_oldX          = e.X;
            m_oldY          = e.Y;
            // The press position is kept to tell a tap from a drag on release.
            m_mouseDownY    = e.Y;
        }

        protected override void OnMouseMove (MouseEventArgs e)
        {
		    base.OnMouseMove (e);
            if( e.Button == MouseButtons.Left ){
                int yDelta  = m_oldY - e.Y;
                // Upward finger movement gives a positive delta and scrolls toward later rows.
                // Only the last move sets the fling speed, halved by integer division: a 7 pixel
                // move with step 1 gives 3, a 1 pixel move gives 0.
                m_velocity  = (yDelta / 2) * this.StepVelocity;
                ClipVelocity (ref m_velocity);
                m_yOffset  += yDelta;
                ClipScrollPosition ();
                m_oldX      = e.X;
                m_oldY      = e.Y;

                Invalidate ();
            }
        }

        protected override void OnMouseUp (MouseEventArgs e)
        {
		    base.OnMouseUp (e);
            // Travel shorter than one row, measured from the press, counts as a tap.
            if (Math.Abs (e.Y - m_mouseDownY) < m_itemHeight)
            {
                // user clicked on item
                int clickedIndex = FindIndex (e.Y);

                // A tap below the last row selects nothing.
                if (clickedIndex != m_selectedIndex && clickedIndex < m_items.Count)
                {
                    if (m_selectedItem != null)
                    {
                        m_selectedItem.Selected = false;
                    }

                    m_selectedIndex  = clickedIndex;
                    m_selectedItem   = m_items [m_selectedIndex];
                    m_selectedItem.Selected = true;
                }

                // Fires on every tap, even on the row already selected; SelectedItemChanged is
                // raised only by Reset.
                if (SelectedItemClicked != null)
                {
                    SelectedItemClicked (this, new System.EventArgs());
                }

                m_velocity  = 0;
                // A tap also stops any glide and snaps the list to the nearest row.
                AdjustPosition ();
            }
            else
            {
                // Hands the last drag velocity to the timer and clears the brake flag so
                // BrakeVelocity recomputes its step for this fling.
                m_timer.Enabled   = true;
                b_BrakeVelocity = false;
            }

            m_mouseDownY    = -1;
            this.Capture    = false;
            Invalidate ();
        }
        #endregion


        /// <summary>
        /// Returns the list to its start state: stopped, at the top, nothing selected, buffer
        /// rebuilt at the current m_Bounds size.
        /// </summary>
        private void Reset ()
        {
            if (!m_updating)
            {
                m_timer.Enabled     = false;
                m_selectedItem      = null;
                m_selectedIndex     = -1;
                this.Capture        = false;
                m_velocity          = 0;
                m_yOffset           = 0;
                CreateBackBuffer ();
                Invalidate ();	

                if (SelectedItemChanged != null)
                {
                    SelectedItemChanged (this, new System.EventArgs ());
                }
            }
        }

        private void CleanupBackBuffer ()
        {
            if (m_backBufferBitmap != null)
            {
                m_backBufferBitmap.Dispose ();
                m_backBufferBitmap = null;

                m_backBuffer.Dispose ();
                m_backBuffer    = null;
            }
        }

        private void CreateBackBuffer ()
        {
            // The old buffer is disposed first so repeated Resets do not pile up bitmaps.
            CleanupBackBuffer ();
            m_backBufferBitmap  = new Bitmap  (m_Bounds.Width, m_Bounds.Height);
            m_backBuffer        = Graphics.FromImage(m_backBufferBitmap); 
        }
        public void SetBackBitmap(Bitmap b)
        {
            // The buffer's Graphics must draw into the new bitmap, not the one released here.
            CleanupBackBuffer ();
            m_backBufferBitmap  = b;
            m_backBuffer        = Graphics.FromImage(m_backBufferBitmap);
        }
        private Rectangle ItemBounds (int index)
        {
            // Rows lie end to end from offset 0; with 60 pixel rows and offset 90, row 2 starts at
            // Top plus 30.
            int y = m_Bounds.Top + (m_itemHeight * index - m_yOffset);
            return new Rectangle (m_Bounds.Left, y, m_Bounds.Width, m_itemHeight);
        }
        
        // get index of the item at a given y co-ord
        private int FindIndex (int y)
        {
            return (y + m_yOffset - m_Bounds.Top) / m_itemHeight;
        }
        // member variables
        private int                     m_maxVelocity   = 10;
        /// <summary>
        /// Shared unit of the scroll motion: drag speed multiplier, slowdown per ten ticks, and
        /// above 2 a two-pixel brake step.
        /// </summary>
        public int              StepVelocity = 1;
          
        private int                     m_oldX;
        private int                     m_oldY;
        private int                     m_yOffset;
        private int                     m_selectedIndex;
        private IKListItem              m_selectedItem;
        private int                     m_velocity      = 0;
        private int                     m_timerCount    = 0;

        private Rectangle               m_Bounds;
        private int                     m_itemHeight = 60;
        /// <summary>
        /// Holds -1 while no press is in progress.
        /// </summary>
        private int                     m_mouseDownY    = -1;
        private System.Windows.Forms.Timer   m_timer         = new System.Windows.Forms.Timer();
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // KListControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Name = "KListControl";
            this.Click += new System.EventHandler(this.KListControl_Click);
            this.ResumeLayout(false);

        }
        private void KListControl_Click(object sender, System.EventArgs e)
        {
        }



       
    }
}
