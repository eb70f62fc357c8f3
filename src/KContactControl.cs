/*
 * Draws a vertically scrolling list of contact rows into an off-screen bitmap and lets the user
 * drag it, fling it, jump by initial letter or tap a row. Touch handlers turn finger movement into
 * m_yOffset and m_velocity. OnPaint finds the first visible row with FindIndex, renders rows from
 * there, then draws the A–Z bar. After a drag the timer keeps applying and decaying the velocity,
 * while ClipScrollPosition holds the offset inside the list. Item changes go through Reset, which
 * BeginUpdate/EndUpdate can defer. A tap passes the row's Text, its number, to OnPickContact.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;

namespace DaldeTro
{
    /// <summary>
    /// m_Bounds is resized only through ItemHeight (height) and ItemWidth (width), so a host must
    /// set both after sizing the control; drawing, hit testing and the back buffer all follow
    /// m_Bounds rather than the live control size.
    /// </summary>
    public class KContactControl : UserControl
    {
        #region IKContactItem Interface

        /// <summary>
        /// Row contract the list works against: ContactName drives the letter jump, Text is what a
        /// tap reports, Selected controls the highlight, and Render draws the row into a rectangle
        /// the list computes.
        /// </summary>
        public interface IKContactItem
        {
            KContactControl Parent { get; set; }
            bool Selected { get; set; }
            string Text { get; set; }
            string ContactName { get; set; }
            object Value { get; set; }

            /// <summary>
            /// bounds is in back-buffer coordinates and may lie partly above or below the visible
            /// area when the list is scrolled mid-row.
            /// </summary>
            void Render(Graphics g, Rectangle bounds);
        }
        #endregion

        //===============================================

        #region VGA Settings

        private int yPos = 0;
        /// <summary>
        /// yPos and yDim are computed in DrawNavigationBar and reused by OnMouseDown and OnMouseUp
        /// for hit testing, so the bar responds correctly only after at least one paint.
        /// </summary>
        private int yDim = 0;
        private int fontHeight = 0;

        /// <summary>
        /// Upper bound, in pixels per tick, that ClipVelocity applies to a drag-derived velocity in
        /// either direction.
        /// </summary>
        int m_maxVelocity = 10;
        /// <summary>
        /// Amount the momentum velocity loses every tenth timer tick, and the multiplier applied to
        /// half the drag step when computing velocity; the list stops moving once the velocity's
        /// magnitude is not above it.
        /// </summary>
        public int StepVelocity = 1;
        /// <summary>
        /// Multiplier for every navigation-bar dimension, e.g. 2 doubles the 15-pixel bar width to
        /// 30.
        /// </summary>
        public int ScaleToVGA = 1;

        #endregion
        //================================================
        #region Member Variables

        private List<IKContactItem> m_items = new List<IKContactItem>();
        /// <summary>
        /// While true, Reset does nothing, so many AddItem calls cost one rebuild at EndUpdate.
        /// </summary>
        private bool m_updating;
        private int m_itemHeight = 60;
        /// <summary>
        /// Y of the press, used in OnMouseUp to tell a tap from a drag; -1 means no press is in
        /// progress.
        /// </summary>
        private int m_mouseDownY = -1;
        /// <summary>
        /// Drives momentum scrolling after the finger lifts; its tick interval is set to 10 ms in
        /// the constructor.
        /// </summary>
        private Timer m_timer = new Timer();

        /// <summary>
        /// Off-screen surface every paint draws into before one copy to the screen, sized to
        /// m_Bounds by CreateBackBuffer.
        /// </summary>
        private Bitmap m_backBufferBitmap;
        private Graphics m_backBuffer;
        /// <summary>
        /// Null when the skin file cannot be loaded, in which case OnPaint skips the background
        /// step.
        /// </summary>
        private Bitmap m_backgroundImg;

        /// <summary>
        /// Copied into new brushes per item by AddItem(string, string, Image), so changing these
        /// later does not affect rows already added.
        /// </summary>
        public Color NameTextColor;
        public Color NumberTextColor;
        public Color ScrollBarColor;
        public Color SelectedColor;

        public string debug_Text;
        /// <summary>
        /// Only a loop cursor for OnPaint; it carries nothing between paints.
        /// </summary>
        private int startIndex;

        #endregion

        /// <summary>
        /// One-based position last set by SetIndex.
        /// </summary>
        public int ListIndex = 0;
        /// <summary>
        /// Bar letters from top to bottom; index i is both the drawn cell and the letter matched
        /// against names in OnMouseUp.
        /// </summary>
        private char[] letters = { 'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'I', 'J', 'K', 'L', 'M', 'N', 'O', 'P', 'Q', 'R', 'S', 'T', 'U', 'V', 'W', 'X', 'Y', 'Z' };

        public event PickerEventHandler OnPickContact;

        #region Private

        private int m_oldX = 0;
        private int m_oldY = 0;
        /// <summary>
        /// Pixels the content is scrolled up: row i's top is m_Bounds.Top + i*m_itemHeight -
        /// m_yOffset, and the value stays between 0 and Count*m_itemHeight - m_Bounds.Height.
        /// </summary>
        private int m_yOffset = 0;
        /// <summary>
        /// -1 when nothing is selected; set by a tap and cleared by Reset.
        /// </summary>
        private int m_selectedIndex = -1;
        private IKContactItem m_selectedItem;
        /// <summary>
        /// Pixels added to m_yOffset per timer tick; positive scrolls toward later rows.
        /// </summary>
        private int m_velocity = 0;
        /// <summary>
        /// Counts ticks so the velocity decays only every tenth tick.
        /// </summary>
        private int m_timerCount = 0;
        private bool m_Waiting = false;
        private bool m_bDrawNavigationBar = false;
        /// <summary>
        /// Set when a press lands on the A–Z bar so the release is treated as a letter jump rather
        /// than a tap or fling.
        /// </summary>
        private bool m_bPressedOnBar = false;
        private Rectangle m_Bounds;

        #endregion

        #region Public Properties

        public string SelectedPhoneNumber;
        
        #endregion //Public Properties
        public KContactControl()
        {
            // Taken from the control's bounds at construction; ItemHeight and ItemWidth must
            // supply the real size afterwards, since the back buffer is built from this rectangle.
            m_Bounds = new Rectangle(
                this.Bounds.Left, this.Bounds.Top, this.Bounds.Width, this.Bounds.Height);
            CreateBackBuffer();
            m_backgroundImg = null;
            // Location gives the assembly path, so the skin folder is resolved next to the
            // executable.
            string AppPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string sFilename = AppPath + "/Skins/" + MainForm.m_PathSkin + "/bg.contacts.jpg";

            // A missing or unreadable background file leaves m_backgroundImg null instead of
            // failing construction.
            try
            {
                m_backgroundImg = new Bitmap(sFilename);
            }
            catch
            {
                
            }

            //Set the Timer properties
            m_timer.Interval = 10;
            m_timer.Tick += new EventHandler( m_timer_Tick );
        }

        protected override void Dispose(bool disposing)
        {
            // The back buffer and background are released and the timer stopped so no further
            // ticks call Invalidate on a disposed control.
            CleanupBackBuffer();            
            m_timer.Enabled = false;            
            m_timer.Dispose();
            if (m_backgroundImg != null)
                m_backgroundImg.Dispose();
            base.Dispose(disposing);
        }
        
        public event EventHandler SelectedItemChanged;

        #region Public Properties

        public IKContactItem this[int index]
        {
            get
            {
                // Throws for an index outside 0..Count-1, as List<T> does.
                return ( m_items[ index ] );
            }
        }

        public int SelectedIndex
        {
            get
            {
                return ( m_selectedIndex );
            }
        }

        public IKContactItem SelectedItem
        {
            get
            {
                return ( m_selectedItem );
            }
        }

        public bool Waiting
        {
            get
            {
                return m_Waiting;
            }
            set
            {
                m_Waiting = value;
            }
        }

        public int Count
        {
            get
            {
                return ( m_items.Count );
            }
        }

        public int MaxVelocity
        {
            get
            {
                return ( m_maxVelocity );
            }

            set
            {
                m_maxVelocity = value;
            }
        }

        public int ItemHeight
        {
            get
            {
                return ( m_itemHeight );
            }
            set
            {
                // A row-height change also refreshes the bounds height from the current control
                // height; Reset then rebuilds the back buffer at that size and scrolls to the top.
                m_itemHeight = value;
                m_Bounds.Height = this.Height;
                Reset();
            }
        }

        public int ItemWidth
        {
            get
            {
                return ( m_Bounds.Width );
            }
            set
            {
                // Only the width is stored; the back buffer keeps its old size until the next
                // Reset.
                m_Bounds.Width = value;
            }
        }
        

        #endregion //Public Properties
        #region Public Methods

        /// <summary>
        /// Method to add a contact item to the list
        /// </summary>
        /// <param name="name">Contact name</param>
        /// <param name="number">Contact phone number</param>
        /// <param name="picture">Contact picture</param>
        public void AddItem( string name, string number, Image picture  )
        {
            // Each item gets its own brushes built from the control's current colours.
            KContactItem item = new KContactItem(this, name, number, picture, "");
            item.m_NameTextColor = new SolidBrush(this.NameTextColor);
            item.m_NumberTextColor = new SolidBrush(this.NumberTextColor);
            item.m_SelectedColor = new SolidBrush(this.SelectedColor);
            this.AddItem(item);
        }
        public void AddItem( IKContactItem item )
        {
            // Parent is overwritten so the item always points back to this list, and selection is
            // cleared so a re-added item does not appear highlighted.
            item.Parent = this;
            item.Selected = false;
            // Duplicates are not checked; the same item added twice appears as two rows.
            m_items.Add( item );
            Reset();
        }

        /// <summary>
        /// Removes item from the list
        /// </summary>
        /// <param name="item">Item to be removed</param>
        public void RemoveItem( IKContactItem item )
        {
            // Removes only the first occurrence; a missing item is ignored, but Reset still
            // scrolls to the top and clears the selection.
            m_items.Remove( item );
            Reset();
        }

        /// <summary>
        /// Method to Clear the list
        /// </summary>
        public void Clear()
        {
            m_items.Clear();
            Reset();
        }

        public void Invalidate( IKContactItem item )
        {
            // IndexOf returns -1 for an item not in the list, which yields a rectangle one row
            // above row 0; the intersection test below then usually skips it.
            Rectangle itemBounds = ItemBounds( m_items.IndexOf( item ) );

            // Only rows overlapping the visible area trigger a repaint.
            if( m_Bounds.IntersectsWith( itemBounds ) )
                base.Invalidate( itemBounds );
        }

        public void BeginUpdate()
        {
            m_updating = true;
        }

        public void EndUpdate()
        {
            // The flag must be cleared before Reset, otherwise Reset would still skip its work.
            m_updating = false;
            Reset();
        }

        #endregion

        //Method to set the ScrollBar Index
        public void SetIndex( int value )
        {
            // Scrolls so row value sits at the top, e.g. value 3 with 60-pixel rows gives offset
            // 180, then clips so the list never scrolls past its end.
            m_yOffset = m_itemHeight * value;
            ClipScrollPosition();
            base.Invalidate();

            ListIndex = value + 1;
        }
        #region Event Handlers

        //Timer Tick Handler
        private void m_timer_Tick( object sender, EventArgs e )
        {
            // Momentum runs only while the finger is up; during a drag OnMouseMove moves the list
            // directly.
            if( !this.Capture && m_velocity != 0 )
            {
                // Velocities at or below StepVelocity no longer move the list and end the fling.
                if( Math.Abs( m_velocity ) > StepVelocity )
                {
                    m_yOffset += m_velocity;
                    ClipScrollPosition();
                    // Decay happens every tenth tick: velocity 10 with step 1 loses 1 per 10
                    // ticks, so it takes 90 ticks to fall to 1.
                    if( ( ++m_timerCount % 10 ) == 0 )
                    {
                        // The decrement is applied toward zero only while the velocity stays
                        // beyond ±StepVelocity, so it never crosses zero here.
                        if( ( m_velocity ) < -StepVelocity )
                            m_velocity += StepVelocity;
                        else if( ( m_velocity ) > StepVelocity )
                            m_velocity -= StepVelocity;
                    }
                }
                else
                    m_velocity = 0;
                base.Invalidate();
            }
            // The timer stops once velocity is zero, which ClipScrollPosition, a tap or the end of
            // the fling sets.
            if( m_velocity == 0 )
                m_timer.Enabled = false;
        }

        #endregion

        #region Private

        //Keeps the value for front or back scrolling withing the know range
        private void ClipScrollPosition()
        {
            //Comparing the yOffset value for its bounds
            if( ( m_yOffset < 0 ) || ( ( m_items.Count * m_itemHeight ) <= m_Bounds.Height ) )
            {
                //If it goes to the ScrollBar limits, Reset the values
                m_yOffset = 0;
                // A negative offset, or a list no taller than the view, pins the offset to zero
                // and stops momentum; e.g. 4 rows of 60 in a 300-pixel view cannot scroll.
                m_velocity = 0;
                m_timer.Enabled = false;
                return;
            }

            // The maximum offset shows the last row at the bottom: 20 rows of 60 in a 300-pixel
            // view give 1200 - 300 = 900.
            if( ( m_yOffset > ( m_items.Count * m_itemHeight ) - m_Bounds.Height ) )
            {
                //If it goes to the ScrollBar limits, Reset values
                m_yOffset = ( m_items.Count * m_itemHeight ) - m_Bounds.Height;
                m_velocity = 0;
                m_timer.Enabled = false;
            }
        }

        //Keeps the value for velocity withing the know range (-MaxVelocity, MaxVelocity)
        private void ClipVelocity( ref int velocity )
        {
            // Clamps to [-m_maxVelocity, m_maxVelocity]; e.g. 14 with the default max of 10
            // becomes 10.
            velocity = Math.Min( velocity, m_maxVelocity );
            velocity = Math.Max( velocity, -m_maxVelocity );
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Left empty so the base class does not erase the screen before the buffered paint, which
        /// would cause flicker.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnPaint( PaintEventArgs e )
        {            
            // Until a back buffer exists the base paint runs instead.
            if( m_backBuffer != null )
            {
                // Draw Background
                if (m_backgroundImg != null)
                {
                    // Copies the region of the background image at the control's own Left/Top,
                    // unscaled, to the buffer's origin.
                    m_backBuffer.DrawImage(m_backgroundImg,
                            new Rectangle(0, 0, m_Bounds.Width, m_Bounds.Height),
                            new Rectangle(this.Bounds.Left, this.Bounds.Top,
                                         m_Bounds.Width, m_Bounds.Height),
                                        GraphicsUnit.Pixel);
                }

                // Start to draw items at zero position of back buffer
                startIndex = FindIndex(m_Bounds.Top);
                // FindIndex returns -1 only when the top row index is at or past Count, e.g. for
                // an empty list.
                if (startIndex == -1)
                {
                    base.OnPaint(e);
                    return;
                }
                // When the list is scrolled mid-row, the first visible row starts above
                // m_Bounds.Top; e.g. offset 100 with 60-pixel rows gives row 1, which starts at
                // top - 40.
                Rectangle targetBounds = ItemBounds(startIndex);                
                // Rows are drawn until one falls fully below the view, so at most one partial row
                // appears at each edge.
                while (startIndex < m_items.Count)
                {
                    // Stop if item bounds are outside of the control's bounds
                    if (!m_Bounds.IntersectsWith(targetBounds))
                        break;

                    m_items[startIndex].Render(m_backBuffer, targetBounds);
                    startIndex++;
                    targetBounds.Offset(0, m_itemHeight);
                }                

                // Draw the right Alphabetical Navigation Bar  
                DrawNavigationBar(m_backBuffer);
                // Single copy of the finished frame to the screen.
                e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
                                
                return;
            }
            
            base.OnPaint( e );
        }

        private void DrawNavigationBar(Graphics gx)
        {
            // Screens 400 or 800 pixels tall use 8-point letters; all others use 7-point.
            if (MainForm.m_ScreenHeight == 400 || MainForm.m_ScreenHeight == 800)
            {
                fontHeight = 8;
            }
            else
            {
                fontHeight = 7;
            }

            // Bar height before scaling is 26 letters of fontHeight+1 plus 2, e.g. 8 gives 236.
            yDim = (fontHeight + 1) * 26 + 2;
            // Centres the bar vertically: a 300-pixel height, scale 1 and yDim 236 give yPos = top
            // + 32.
            yPos = m_Bounds.Top +
                (m_Bounds.Height - (yDim * ScaleToVGA)) / 2;

            Rectangle drawArea = new Rectangle(
                m_Bounds.Right - 15 * ScaleToVGA,
                yPos,
                15 * ScaleToVGA,
                (yDim + 1) * ScaleToVGA);
            
            // Bar background is 15 scaled pixels wide along the right edge.
            SolidBrush barBrush = new SolidBrush(ScrollBarColor);
            Pen barPen = new Pen(ScrollBarColor);
            gx.FillRectangle(barBrush, drawArea);

            // Lines sit one pixel above and at the bottom edge of the filled area, inset one
            // scaled pixel on the left and two pixels on the right.
            gx.DrawLine(
                barPen,
                drawArea.Left + (1 * ScaleToVGA),
                drawArea.Top - 1,
                drawArea.Right - 2,
                drawArea.Top - 1);

            gx.DrawLine(
                barPen,
                drawArea.Left + (1 * ScaleToVGA),
                drawArea.Bottom ,
                drawArea.Right - 2,
                drawArea.Bottom);

            StringFormat drawFormat = new StringFormat();
            
            drawFormat.Alignment = StringAlignment.Center;
            Font letterFont = new Font("Tahoma", fontHeight, FontStyle.Bold);

            for (int i = 0; i < 26; i++)
            {
                // Letter i's cell starts i*(fontHeight+1) scaled pixels down and is fontHeight+3
                // tall, so neighbouring cells overlap by two scaled pixels; OnMouseUp hit tests
                // with the same formula.
                Rectangle rectDraw = new Rectangle(
                    m_Bounds.Right - 15 * ScaleToVGA,
                    yPos+ (i*(fontHeight + 1)*ScaleToVGA),
                    15 * ScaleToVGA,
                    (fontHeight + 3) * ScaleToVGA);
            
                gx.DrawString(Convert.ToString(letters[i]),
                    letterFont,
                    Brushes.Black,
                    rectDraw,
                    drawFormat);
            }
            letterFont.Dispose();
            drawFormat.Dispose();
            barPen.Dispose();
            barBrush.Dispose();
        }

        #endregion

        protected override void OnMouseDown(MouseEventArgs e)
        {
                base.OnMouseDown(e);
                // Capture keeps move and up events coming when the finger leaves the control, and
                // the timer tick checks it to pause momentum while the finger is down.
                this.Capture = true;

                m_oldX = e.X;
                m_oldY = e.Y;

                // m_oldY tracks the moving finger, while m_mouseDownY keeps the press position for
                // the tap test.
                m_mouseDownY = e.Y;

                Rectangle evtArea = new Rectangle(e.X, e.Y, 1, 1);
                // The bar hit area uses yPos and yDim from the last paint and is (yDim+2) scaled
                // pixels tall, one more than the drawn bar.
                Rectangle barArea = new Rectangle(
                    m_Bounds.Right - 15 * ScaleToVGA,
                    yPos,
                    15 * ScaleToVGA,
                    (yDim +2) * ScaleToVGA);

                if (barArea.IntersectsWith(evtArea))
                {
                    m_bPressedOnBar = true;
                }

                base.Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
                base.OnMouseMove(e);

                if (e.Button == MouseButtons.Left)
                {
                    // Positive when the finger moves up, which scrolls toward later rows.
                    int offset = m_oldY - e.Y;
                    // Fling velocity is half the last move step times StepVelocity: a 20-pixel
                    // step with step 1 gives 10, and a 1-pixel step gives 0 through integer
                    // division.
                    m_velocity = (offset / 2) * StepVelocity;
                    ClipVelocity(ref m_velocity);
                    // The list follows the finger one to one, whatever the velocity.
                    m_yOffset += offset;
                    ClipScrollPosition();
                    m_oldX = e.X;
                    m_oldY = e.Y;
                    base.Invalidate();
                }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
                base.OnMouseUp(e);

                // A press that started on the bar is resolved here as a letter jump, even if the
                // drag also scrolled the list.
                if (m_bPressedOnBar)
                {
                    Rectangle mouseUpArea = new Rectangle(e.X, e.Y, 1, 1);
                    for (int i = 0; i < 26; i++)
                    {
                        Rectangle navBarArea = new Rectangle(
                            m_Bounds.Right - 15 * ScaleToVGA,
                            yPos + (i * (fontHeight + 1) * ScaleToVGA),
                            15 * ScaleToVGA,
                            (fontHeight + 3) * ScaleToVGA);

                        // Cells overlap, so the first (upper) letter whose cell contains the point
                        // wins.
                        if (navBarArea.IntersectsWith(mouseUpArea))
                        {
                            for (int x = 0; x < m_items.Count; x++)
                            {
                                // The target is the first row in list order whose name starts with
                                // exactly that uppercase letter; the comparison is case sensitive,
                                // and a letter with no match leaves the position unchanged.
                                if (!String.IsNullOrEmpty(m_items[x].ContactName) &&
                                    m_items[x].ContactName[0] == letters[i])
                                {
                                    // Puts the matching row at the top, clipped so the last screen
                                    // stays full: row 18 of 20 with 60-pixel rows in a 300-pixel
                                    // view gives 1080, clipped to 900.
                                    m_yOffset = m_itemHeight * x;
                                    ClipScrollPosition();
                                    base.Invalidate();
                                    m_bPressedOnBar = false;
                                    return;
                                }
                            }                            
                        }
                    }
                    base.Invalidate();
                    m_bPressedOnBar = false;
                    return;
                }
                
                // Finger travel under one row height counts as a tap; anything longer hands off to
                // momentum scrolling.
                if (Math.Abs(e.Y - m_mouseDownY) < (m_itemHeight))
                {
                    m_selectedIndex = FindIndex(e.Y);
                    // A tap below the last row selects nothing and only releases the capture.
                    if (m_selectedIndex == -1)
                    {
                        m_mouseDownY = -1;
                        this.Capture = false;
                        return;
                    }
                    // Only one row is highlighted at a time.
                    if (m_selectedItem != null)
                        m_selectedItem.Selected = false;
                    
                    m_selectedItem = m_items[m_selectedIndex];
                    m_selectedItem.Selected = true;
                    // Reports the tapped row's Text, which for KContactItem is its phone number.
                    if (this.OnPickContact != null)
                        this.OnPickContact(m_selectedItem.Text);
                    // A tap cancels any remaining fling.
                    m_velocity = 0;
                }
                else
                    m_timer.Enabled = true;

                // Marks that no press is in progress and releases the capture so timer ticks can
                // scroll again.
                m_mouseDownY = -1;
                this.Capture = false;
                base.Invalidate();
        }

        #region Private

        private void Reset()
        {
            // Skipped between BeginUpdate and EndUpdate.
            if( !m_updating )
            {
                m_timer.Enabled = false;
                m_selectedItem = null;
                m_selectedIndex = -1;
                this.Capture = false;
                m_velocity = 0;
                // Any change to the items returns the list to the top with no selection and no
                // motion.
                m_yOffset = 0;

                // The buffer is rebuilt at the current m_Bounds size, which picks up width or
                // height changes.
                CreateBackBuffer();
                
                // A repaint is queued, then SelectedItemChanged is raised because the selection
                // has just been cleared.
                base.Invalidate();

                // Fire the SelectedItemChanged event
                if( SelectedItemChanged != null )
                    SelectedItemChanged( this, new EventArgs() );
            }
        }

        private void CleanupBackBuffer()
        {
            // Bitmap and Graphics are created together, so one null check covers both.
            if( m_backBufferBitmap != null )
            {
                m_backBufferBitmap.Dispose();
                m_backBufferBitmap = null;

                m_backBuffer.Dispose();
                m_backBuffer = null;
            }
        }

        private void CreateBackBuffer()
        {
            CleanupBackBuffer();
            // System.Drawing requires a positive width and height here.
            m_backBufferBitmap = new Bitmap(m_Bounds.Width, m_Bounds.Height);
            m_backBuffer = System.Drawing.Graphics.FromImage(m_backBufferBitmap);
        }

        public void SetBackBitmap(Bitmap b)
        {
            // The buffer's Graphics must draw into the new bitmap, not the one released here.
            CleanupBackBuffer();
            m_backBufferBitmap = b;
            m_backBuffer = System.Drawing.Graphics.FromImage(m_backBufferBitmap);
        }
        
        private Rectangle ItemBounds( int index )
        {
            // Row top in control coordinates: row 3 with 60-pixel rows, offset 100 and top 0 gives
            // 80.
            int top = m_Bounds.Top + ( ( m_itemHeight * index ) - m_yOffset );
            return ( new Rectangle( m_Bounds.Left, top, m_Bounds.Width, m_itemHeight ) );
        }

        private int FindIndex( int y )
        {
            // Inverse of ItemBounds: y 130 with offset 100, top 0 and 60-pixel rows gives 230/60 =
            // 3.
            int index = ( ( y + m_yOffset - m_Bounds.Top ) / m_itemHeight );

            // Only indexes at or past Count become -1.
            return ( ( index >= m_items.Count ) ? -1 : index );
        }
        #endregion

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // KContactControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.Name = "KContactControl";
            this.Click += new System.EventHandler(this.KContactControl_Click);
            this.ResumeLayout(false);

        }

        private void KContactControl_Click(object sender, EventArgs e)
        {

        }
    }

    #region TouchListBoxItem

    /// <summary>
    /// One contact row: it holds the name, number, optional picture and the brushes AddItem gives
    /// it, and draws itself into the rectangle the list passes.
    /// </summary>
    public class KContactItem : KContactControl.IKContactItem
    {

        public KContactItem( KContactControl parent, string name, string number, Image picture, object value )
        {
            m_parent = parent;
            m_ContactName = name;
            m_ContactNumber = number;
            m_ContactPicture = picture;
            m_value = value;
            m_Pen = new Pen( Color.LightGray );
            m_FontBold = new Font( "Tahoma", 10, FontStyle.Bold );
            m_FontRegular = new Font( "Tahoma", 8, FontStyle.Regular );

            // The picture fills the row height minus one pixel, with width equal to height/1.15
            // rounded; e.g. 60-pixel rows give 59 by 51.
            pictureHeight = parent.ItemHeight - 1;
            pictureWidth = Convert.ToInt32(pictureHeight / 1.15f);
            // Sizes are read from the parent when the item is built, so rows added before a later
            // ItemHeight change keep the old picture size.
            if (parent.Size.Width > 240)
            {
                // Parents wider than 240 double the text offsets, e.g. x 42 becomes 84.
                c_OFFSET_TEXT_POS_X *= 2;
                c_OFFSET_TEXT_POS_Y_1 *= 2;
                c_OFFSET_TEXT_POS_Y_2 *= 2;
            }
            string AppPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string sFilename = AppPath + "/Skins/" + MainForm.m_PathSkin + "/null.contact.picture.png";
            
            // A missing placeholder image leaves m_NullContactPicture null, and Render then draws
            // no picture.
            try
            {
                m_NullContactPicture = new Bitmap(sFilename);
            }
            catch
            {

            }
            
        }

        public bool Selected
        {
            get
            {
                return m_selected;
            }
            set
            {
                m_selected = value;
            }
        }

        public string Text
        {
            get
            {
                // Text maps to the number, which is what a tap reports.
                return m_ContactNumber;
            }
            set
            {
                m_ContactNumber = value;
            }
        }

        public string ContactName
        {
            get
            {
                return m_ContactName;
            }
            set
            {
                m_ContactName = value;
            }
        }

        public object Value
        {
            get
            {
                return m_value;
            }
            set
            {
                m_value = value;
            }
        }

        public KContactControl Parent
        {
            get
            {
                return m_parent;
            }
            set
            {
                m_parent = value;
            }
        }

        public void Render( Graphics g, Rectangle bounds )
        {
            // Selected rows are filled first, so the separators and content are drawn on top of
            // the highlight.
            if (m_selected)
                g.FillRectangle(m_SelectedColor, bounds);
            
            // Separator lines run along the top and bottom edges; adjacent rows draw over each
            // other's edges.
            g.DrawLine( m_Pen, bounds.Left, bounds.Top, bounds.Right, bounds.Top );
            g.DrawLine( m_Pen, bounds.Left, bounds.Bottom, bounds.Right, bounds.Bottom );

            if (m_ContactPicture != null)
            {
                Rectangle rectDraw = new Rectangle(bounds.Left, bounds.Top + 1, pictureWidth, pictureHeight);
                // The source rectangle cut from the photo comes from MyTool.AdjustPictureSize for
                // the target width and height.
                Rectangle rectCopy = MyTool.AdjustPictureSize(m_ContactPicture, pictureWidth, pictureHeight);
                g.DrawImage(m_ContactPicture, rectDraw, rectCopy, GraphicsUnit.Pixel);
            }
            else if (m_NullContactPicture != null)
            {
                Rectangle rectDraw = new Rectangle(bounds.Left, bounds.Top + 1, pictureWidth, pictureHeight);
                // Without a photo, the whole placeholder image, when it loaded, is scaled into the
                // same box.
                Rectangle rectCopy = new Rectangle(0, 0, m_NullContactPicture.Width, m_NullContactPicture.Height);
                g.DrawImage(m_NullContactPicture, rectDraw, rectCopy, GraphicsUnit.Pixel);
            }

            // Rows with no name draw neither the name nor the number.
            if (!String.IsNullOrEmpty(this.m_ContactName))
            {
                g.DrawString(m_ContactName,
                            m_FontBold,
                            m_NameTextColor,
                            bounds.Left + c_OFFSET_TEXT_POS_X, bounds.Top + c_OFFSET_TEXT_POS_Y_1);

                // The number uses the regular font at the second vertical offset, under the name.
                g.DrawString(m_ContactNumber,
                            m_FontRegular,
                            m_NumberTextColor,
                            bounds.Left + c_OFFSET_TEXT_POS_X, bounds.Top + c_OFFSET_TEXT_POS_Y_2);
            }
        }

        private Font m_FontBold;
        private Font m_FontRegular;
        private Pen m_Pen;
        private KContactControl m_parent;

        public Brush m_NameTextColor;
        public Brush m_NumberTextColor;
        public Brush m_SelectedColor;

        private int pictureHeight;
        private int pictureWidth;
        
        /// <summary>
        /// Text offsets from the row's left and top edges, doubled by the constructor on wide
        /// parents.
        /// </summary>
        private int c_OFFSET_TEXT_POS_X = 42;
        private int c_OFFSET_TEXT_POS_Y_1 = 5;
        private int c_OFFSET_TEXT_POS_Y_2 = 21;

        private string m_ContactName;
        private string m_ContactNumber;
        private Image m_ContactPicture;
        private Bitmap m_NullContactPicture;
        private object m_value;
        private bool m_selected;
    }
    #endregion
}
