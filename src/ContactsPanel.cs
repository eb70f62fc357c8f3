/*
 * Shows a full-screen panel that loads every contact with a mobile number into a kinetic list on a
 * background thread, then texts a proposal for the appointment being edited to the picked contact
 * when the user presses Send. The constructor starts the loader thread and a 250 ms timer. Each
 * tick repaints, and OnPaint draws a circling three-dot animation until the loader's flag turns
 * true; it then ends the list's update batch and shows the list. The picker event stores the
 * chosen string in the static SendTo, which SendAppointment reads. SaveAppointment writes the same
 * edited fields into a new calendar item, plus repeat, category, alarm and all-day settings read
 * from MainForm.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using Microsoft.Win32;
using System.IO;
using Microsoft.WindowsMobile.PocketOutlook;

namespace DaldeTro
{
    public class ContactsPanel : Panel
    {
        /// <summary>
        /// Index of the first of the three animation dots in the angle tables; DrawAnimation cycles
        /// it through 0 to 7.
        /// </summary>
        private int m_FramePosition;
        /// <summary>
        /// Set by the loader thread once every contact has been handed to the list. OnPaint reads
        /// it on the UI thread to switch from the animation to the list.
        /// </summary>
        private bool m_bContactLoaded;
        /// <summary>
        /// Reused for every send: CreateAppointmentData overwrites its subject, location, start and
        /// duration each time before it is turned into message text.
        /// </summary>
        private Appointment appointmentShowing = new Appointment();

        /// <summary>
        /// A Windows Forms timer, so its Tick runs on the UI thread and can call Invalidate
        /// directly.
        /// </summary>
        System.Windows.Forms.Timer m_WaitTimer = new System.Windows.Forms.Timer();
        System.Threading.Thread backThread;
        /// <summary>
        /// Static, so the last picked value outlives this panel instance. It is null until
        /// something is picked, which SendAppointment treats as no contact chosen.
        /// </summary>
        public static string SendTo;
        /// <summary>
        /// Cosine and sine at 45-degree steps starting from 0 degrees. The tail repeats the start,
        /// so a frame position of up to 7 can still read two entries ahead without wrapping.
        /// </summary>
        private double[] CosValue = new double[] { 1.0, 0.707, 0, -0.707, -1.0, -0.707, 0, 0.707, 1.0, 0.707, 0 };
        private double[] SinValue = new double[] { 0, 0.707, 1.0, 0.707, 0, -0.707, -1.0, -0.707, 0, 0.707, 1.0 };

        private int c_POS_ROLL_X = 12;
        private int c_POS_ROLL_Y = 70;
        private int c_DIM_ROLL_X = 217;
        private int c_MAX_VELOCITY;
        private int c_STEP_VELOCITY;
        private int c_ITEM_HEIGHT = 40;

        private int c_DIM_ROLL_Y;
        /// <summary>
        /// Static, so each new ContactsPanel replaces the list that any earlier one used.
        /// </summary>
        private static KContactControl k_ContactList;

        /// <summary>
        /// OnPaint composes the whole screen into this bitmap and copies it out in one draw, so
        /// partial drawing is never visible.
        /// </summary>
        private Bitmap m_backBufferBitmap = null;
        private Graphics m_backBuffer = null;
        private Bitmap m_backgroundImg = null;

        private IImage m_ImgSaveButtonUp;
        private IImage m_ImgSaveButtonDown;
        private IImage m_ImgCancelButtonUp;
        private IImage m_ImgCancelButtonDown;

        private List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();

        MyTransparentButton ab_SaveButton;
        MyTransparentButton ab_CancelButton;

        public ContactsPanel()
        {
            // Must run first: it sets the panel size that CreateBackBuffer sizes its bitmap from,
            // and it creates the k_ContactList used just below.
            InitializeComponent();
            CreateBackBuffer();
            // The list stays hidden and inside an update batch while the loader thread fills it;
            // OnPaint ends the batch and shows it once loading is done.
            k_ContactList.Visible = false;
            k_ContactList.BeginUpdate();
            // The loader runs off the UI thread so the panel can keep painting its animation; it
            // hands each contact back to the UI thread through Invoke.
            // Invoke needs a window handle on the list or a parent; the panel's own handle is made
            // here, before the loader may reach it, so the list's window is created inside it.
            IntPtr panelHandle = this.Handle;
            backThread = new System.Threading.Thread(PopulateContactList);
            backThread.Start();

            IImagingFactory imgFactory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            string m_skinPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\Skins\" + MainForm.m_PathSkin;
            // If any of the four skin images fails to load, the panel shows an error box and exits
            // the application rather than continuing with missing images.
            try
            {
                imgFactory.CreateImageFromFile(m_skinPath + @"\send.button.png", out m_ImgSaveButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\send.button.over.png", out m_ImgSaveButtonDown);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.png", out m_ImgCancelButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.over.png", out m_ImgCancelButtonDown);
            }
            catch
            {
                System.Windows.Forms.MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                System.Windows.Forms.Application.Exit();
            }

            ab_SaveButton = new MyTransparentButton();
            // Left button at x 10 and right button at x 193, both 36 by 36 on the shared button
            // row. The Save-typed button here shows the send images and sends the SMS when
            // released.
            ab_SaveButton.Size(10, MainForm.m_ButtonPosY, 36, 36);
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_SaveButton.ButtonReleased += new EventHandler(ab_SendButton_Click);
            ButtonContainer.Add(ab_SaveButton);

            ab_CancelButton = new MyTransparentButton();
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;
            ab_CancelButton.ButtonReleased += new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);

            // Started from OnPaint while contacts are loading. Each tick repaints, which both
            // advances the dot animation and rechecks the loaded flag.
            m_WaitTimer.Interval = 250;
            m_WaitTimer.Tick += new EventHandler(m_WaitTimer_Tick);

        }

        /// <summary>
        /// Picks the list geometry from the skin shape and screen width, then creates and styles
        /// the contact list. Skins whose names end in WQVGA or WVGA place it at y 74 with the
        /// kinetic radio height; others use y 60 and 14 pixels more height. On screens wider than
        /// 240 pixels every position and size doubles and the scroll speeds rise. For example, a
        /// wide skin at 480 pixels puts the list at (24, 148), 434 wide, with 80-pixel rows.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();

            //Assign pos and dim depends if WQVGA or VGA or Square
            if(MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_ROLL_Y = 74;
                c_POS_ROLL_X = 12;
                c_DIM_ROLL_Y = MainForm.m_KineticRadioHeight;
                c_DIM_ROLL_X = 217;
            }
            else
            {
                c_POS_ROLL_Y = 60;
                c_POS_ROLL_X = 13;
                c_DIM_ROLL_Y = MainForm.m_KineticRadioHeight + 14;
                c_DIM_ROLL_X = 214;
            }
            Rectangle scrn = System.Windows.Forms.Screen.PrimaryScreen.Bounds;
            if (scrn.Width > 240)
            {
                    c_MAX_VELOCITY = 50;
                    c_STEP_VELOCITY = 10;
                    c_POS_ROLL_X *= 2;
                    c_POS_ROLL_Y *= 2;
                    c_DIM_ROLL_X *= 2;
                    c_DIM_ROLL_Y *= 2;
                    c_ITEM_HEIGHT *= 2;
            }
            else
            {
                c_MAX_VELOCITY = 20;
                c_STEP_VELOCITY = 4;

            }

            this.Size = new System.Drawing.Size(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "ContactsForm";

            k_ContactList = new KContactControl();
            k_ContactList.Location = new Point(c_POS_ROLL_X, c_POS_ROLL_Y);
            k_ContactList.Width = c_DIM_ROLL_X;
            k_ContactList.Height = c_DIM_ROLL_Y;
            k_ContactList.ItemWidth = c_DIM_ROLL_X;
            k_ContactList.ItemHeight = c_ITEM_HEIGHT;
            k_ContactList.MaxVelocity = c_MAX_VELOCITY;
            k_ContactList.StepVelocity = c_STEP_VELOCITY;
            k_ContactList.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            k_ContactList.ScrollBarColor = MyTool.ArrayValueToColor(MainForm.resContactScrollbar);
            k_ContactList.NameTextColor = MyTool.ArrayValueToColor(MainForm.resContactName);
            k_ContactList.NumberTextColor = MyTool.ArrayValueToColor(MainForm.resContactNumber);
            k_ContactList.SelectedColor = MyTool.ArrayValueToColor(MainForm.resContactSelected);
            k_ContactList.OnPickContact += new PickerEventHandler(SetContactField);
            this.Controls.Add(k_ContactList);

            this.ResumeLayout(false);
        }

        /// <summary>
        /// Loads the contacts background from the current skin and allocates a back buffer matching
        /// the panel, so it must run after the panel size is set.
        /// </summary>
        private void CreateBackBuffer()
        {
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.contacts.jpg");
            m_backBufferBitmap = new Bitmap(this.Size.Width, this.Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }

        #region Redefined standard method

        /// <summary>
        /// Left empty so the background is never erased separately; OnPaint covers the whole panel
        /// itself, which avoids flicker.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        /// <summary>
        /// Every paint redraws the full screen into the back buffer in order: the background
        /// stretched to the panel size, the title, the buttons, then either the loading state or
        /// the finished list.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                m_backBuffer.DrawImage(m_backgroundImg, new Rectangle(0, 0, this.Size.Width, this.Size.Height),
                            new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height), GraphicsUnit.Pixel);
            }

            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_ContactTitle, MainForm.c_SCALE_TOVGA);

            foreach (MyTransparentButton b in ButtonContainer)
            {
                b.Render(m_backBuffer);
            }

            Rectangle regionScroll = new Rectangle(c_POS_ROLL_X - 1, c_POS_ROLL_Y - 1, c_DIM_ROLL_X + 1, c_DIM_ROLL_Y + 1);
            // While the loader is running, each paint shows the loading text and one animation
            // frame and keeps the timer on, so that another frame follows.
            if (!m_bContactLoaded)
            {
                StringFormat format = new StringFormat();
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Near;
                Rectangle rect = new Rectangle(c_POS_ROLL_X, c_POS_ROLL_Y + 20, c_DIM_ROLL_X, 40);
                Font loadingFont = new Font("Tahoma", 10f, FontStyle.Regular);
                m_backBuffer.DrawString("Loading...", loadingFont, Brushes.LightGray, rect, format);
                loadingFont.Dispose();
                format.Dispose();
                m_WaitTimer.Enabled = true;
                DrawAnimation(m_backBuffer);
            }
            else
            {
                backThread.Abort();
                // Once loading is done, the timer stops and the list leaves its update batch and
                // becomes visible; later paints repeat these steps.
                m_WaitTimer.Enabled = false;
                k_ContactList.EndUpdate();
                k_ContactList.Visible = true;
            }
            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
            
        }

        private void m_WaitTimer_Tick(object sender, EventArgs e)
        {
            this.Invalidate();
        }
        /// <summary>
        /// Draws three dots (dark gray, light gray and white) at three consecutive 45-degree
        /// positions on a circle of radius 15 scaled by MainForm.c_SCALE_TOVGA, then advances one
        /// step. The centre x is half of the list x plus the list width, and the centre y lies 60
        /// scaled pixels below the list top. At frame 0 the unscaled offsets are (15, 0), about
        /// (10.6, 10.6) and (0, 15); each later frame turns the dots by 45 degrees.
        /// </summary>
        private void DrawAnimation(Graphics gx)
        {
            int x, y;
            int z = 15;
            int r = 6; //length in px
            z *= MainForm.c_SCALE_TOVGA;
            r *= MainForm.c_SCALE_TOVGA;
            x = (int)((c_POS_ROLL_X + c_DIM_ROLL_X) / 2 + z * CosValue[m_FramePosition]);
            y = (int)(c_POS_ROLL_Y + (60 * MainForm.c_SCALE_TOVGA) + z * SinValue[m_FramePosition]);
            gx.FillEllipse(Brushes.DarkGray, x, y, r, r);

            x = (int)((c_POS_ROLL_X + c_DIM_ROLL_X) / 2 + z * CosValue[m_FramePosition + 1]);
            y = (int)(c_POS_ROLL_Y + (60 * MainForm.c_SCALE_TOVGA) + z * SinValue[m_FramePosition + 1]);
            gx.FillEllipse(Brushes.LightGray, x, y, r, r);

            x = (int)((c_POS_ROLL_X + c_DIM_ROLL_X) / 2 + z * CosValue[m_FramePosition + 2]);
            y = (int)(c_POS_ROLL_Y + (60 * MainForm.c_SCALE_TOVGA) + z * SinValue[m_FramePosition + 2]);
            gx.FillEllipse(Brushes.White, x, y, r, r);

            m_FramePosition++;

            // After frame 7 the position wraps to 0, so the reads never go past index 9 of the 11
            // table entries.
            if (m_FramePosition == 8)
            {
                m_FramePosition = 0;
            }

            
        }

        /// <summary>
        /// Runs on the background thread. Restrict keeps only contacts whose mobile number is not
        /// empty. Each contact goes to kListAddItem via Invoke, which waits for the UI thread, so
        /// the flag is set only after every item is in the list. With no matching contacts the flag
        /// is set at once and OnPaint shows an empty list.
        /// </summary>
        public void PopulateContactList()
        {
            OutlookSession OLSession = new OutlookSession();
            ContactCollection OLContacts = OLSession.Contacts.Items.Restrict(@"[MobileTelephoneNumber] <> """"");
            for (int i = 0; i < OLContacts.Count; i++)
            {
                k_ContactList.Invoke(new EventHandler(kListAddItem), OLContacts[i], EventArgs.Empty);
            }
            m_bContactLoaded = true;
        }
        /// <summary>
        /// Runs on the UI thread through Invoke and adds the contact's file-as name, mobile number
        /// and picture as one row.
        /// </summary>
        private void kListAddItem(object obj, EventArgs e)
        {
            Microsoft.WindowsMobile.PocketOutlook.Contact contact = (Microsoft.WindowsMobile.PocketOutlook.Contact)obj;
            k_ContactList.AddItem(contact.FileAs, contact.MobileTelephoneNumber, contact.Picture);
        }
        /// <summary>
        /// Presses any button under the touch point, with a short vibration when vibration is on,
        /// and repaints to show its down image.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Rectangle myPos = new Rectangle(e.X, e.Y, 1, 1);

            foreach (MyTransparentButton b in ButtonContainer)
            {
                if (b.Bounds.IntersectsWith(myPos))
                {
                    if (MainForm.m_bVibrationON)
                    {
                        LED l = new LED();
                        l.Vibrate(40);
                    }

                    b.Pressed = true;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// A button fires only if released over itself after being pressed. A release elsewhere
        /// clears the pressed state of every button not under the point, so dragging off a button
        /// cancels it.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Rectangle myPos = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton b in ButtonContainer)
            {
                if (b.Bounds.IntersectsWith(myPos))
                {
                    if (b.Pressed)
                    {
                        b.MouseReleased();
                        b.Pressed = false;
                        this.Invalidate();
                    }
                }
                else
                {
                    b.Pressed = false;
                    this.Invalidate();
                }
            }
        }

        #endregion Redefined standard method

        /// <summary>
        /// Picker handler: the control passes the picked value as the sender, which is cast to
        /// string and kept for SendAppointment.
        /// </summary>
        public void SetContactField(object sender)
        {
            SendTo = (string)sender;
        }

        private void ab_SendButton_Click(object sender, EventArgs e)
        {
            SendAppointment();
        }

        /// <summary>
        /// Returns to the main panel without sending; SendTo keeps its value.
        /// </summary>
        private void ab_CancelButton_Click(object sender, EventArgs e)
        {
            MainForm.ShowPanel(PanelName.Main);
        }

        /// <summary>
        /// With no contact picked, shows a message box and stops. Otherwise it fills
        /// appointmentShowing from the main panel, lets SmsCreator build the text into Message, and
        /// sends it. A send failure raised as SmsException becomes the text shown; other exceptions
        /// are not caught here. The result dialog panel is created once, added to this panel's
        /// parent, and reused for later sends.
        /// </summary>
        public void SendAppointment()
        {
            string msgSent;

            if (SendTo == null)
            {
                System.Windows.Forms.MessageBox.Show(MainForm.m_ContactTitle, MainForm.m_AppName);
                return;
            }
            CreateAppointmentData();
            string Message = String.Empty;
            SmsCreator.SmsCreateProposalMessages(appointmentShowing, ref Message);
            SmsMessage smsMessage = new SmsMessage(SendTo, Message);

            try
            {
                // The wait cursor covers the blocking Send call.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                System.Windows.Forms.Cursor.Show();
                smsMessage.Send();
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                System.Windows.Forms.Cursor.Hide();
                msgSent = MainForm.m_MsgSmsSent;
            }
            catch (SmsException ex)
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
                System.Windows.Forms.Cursor.Hide();
                msgSent = ex.Message;
            }

            if (MainForm.formDialogSend == null)
            {
                MainForm.formDialogSend = new DialogSendPanel();
                this.Parent.Controls.Add(MainForm.formDialogSend);
            }
            MainForm.formDialogSend.TextToShow = msgSent;
            MainForm.ShowPanel(PanelName.DialogSend);
        }

        /// <summary>
        /// Copies subject and location from the main panel and builds the start from MainForm's
        /// date parts with zero seconds. An impossible date, such as day 31 in a 30-day month,
        /// makes the DateTime constructor throw.
        /// </summary>
        private void CreateAppointmentData()
        {
            appointmentShowing.Subject = MainPanel.tb_Subject.Text;
            appointmentShowing.Location = MainPanel.tb_Location.Text;
            appointmentShowing.Start = new DateTime(MainForm.m_Year, MainForm.m_Month, MainForm.m_Day, MainForm.m_Hour, MainForm.m_Minute, 0);
            appointmentShowing.Duration = new TimeSpan(MainForm.m_DurationHours, MainForm.m_DurationMinutes, 0);
        }

        /// <summary>
        /// Creates a new calendar item and fills it from the same main panel and MainForm values as
        /// the SMS. It then applies repeat, category, alarm and all-day settings, commits the item
        /// with Update, and sets MainForm.b_AppIsSaved.
        /// </summary>
        private void SaveAppointment()
        {
            OutlookSession OLSession = new OutlookSession();
            Appointment appt = OLSession.Appointments.Items.AddNew();

            appt.Subject = MainPanel.tb_Subject.Text;
            appt.Location = MainPanel.tb_Location.Text;
            appt.Start = new DateTime(MainForm.m_Year, MainForm.m_Month, MainForm.m_Day, MainForm.m_Hour, MainForm.m_Minute, 0);
            appt.Duration = new TimeSpan(MainForm.m_DurationHours, MainForm.m_DurationMinutes, 0);


            // Index values follow the order of m_RepeatValue; any value outside 0 to 4 matches no
            // case, and no recurrence is set here.
            switch (MainForm.m_RepeatIndex)
            {
                case 1: //m_RepeatValue = {"Does not repeat", "Daily", "Weekly", "Monthly", "Yearly"};
                    appt.RecurrencePattern.RecurrenceType = RecurrenceType.Daily;
                    break;
                case 2:
                    appt.RecurrencePattern.RecurrenceType = RecurrenceType.Weekly;
                    // Weekly repeats only on the start date's own weekday; for example, a start on
                    // a Tuesday gives a Tuesday-only mask.
                    switch (appt.Start.DayOfWeek)
                    {
                        case DayOfWeek.Sunday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Sunday;
                            break;
                        case DayOfWeek.Monday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Monday;
                            break;
                        case DayOfWeek.Tuesday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Tuesday;
                            break;
                        case DayOfWeek.Wednesday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Wednesday;
                            break;
                        case DayOfWeek.Thursday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Thursday;
                            break;
                        case DayOfWeek.Friday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Friday;
                            break;
                        case DayOfWeek.Saturday:
                            appt.RecurrencePattern.DaysOfWeekMask = DaysOfWeek.Saturday;
                            break;
                    }
                    appt.RecurrencePattern.NoEndDate = true;
                    break;
                case 3:
                    appt.RecurrencePattern.RecurrenceType = RecurrenceType.Monthly;
                    // Monthly repeats on the same day number as the start, with no end date.
                    appt.RecurrencePattern.DayOfMonth = MainForm.m_Day;
                    appt.RecurrencePattern.NoEndDate = true;
                    break;
                case 4:
                    appt.RecurrencePattern.RecurrenceType = RecurrenceType.Yearly;
                    appt.RecurrencePattern.DayOfMonth = MainForm.m_Day;
                    // m_Month is cast straight to the Month enum, so it must be 1 to 12, like the
                    // DateTime month above.
                    appt.RecurrencePattern.MonthOfYear = (Month)MainForm.m_Month;
                    appt.RecurrencePattern.NoEndDate = true;
                    break;
                case 0: //Does not repeat
                    break;
            }

            // The first category value counts as no category, so it is stored as an empty string
            // rather than as its text.
            if (MainForm.m_CategoriesParam != MainForm.m_CategoriesValue[0])
            {
                appt.Categories = MainForm.m_CategoriesParam;
            }
            else
            {
                appt.Categories = "";
            }

            //m_AlarmValue = {"None", "5 minutes", "15 minutes", "30 minutes", "45 minutes", "1 hour"};
            switch (MainForm.m_AlarmIndex)
            {
                // Each alarm index maps to its minutes before the start; an index above 5 leaves
                // the reminder untouched.
                case 0: //None
                    appt.ReminderSet = false;
                    break;
                case 1://5 minutes
                    appt.ReminderSet = true;
                    appt.ReminderMinutesBeforeStart = 5;
                    break;
                case 2://15 minutes
                    appt.ReminderSet = true;
                    appt.ReminderMinutesBeforeStart = 15;
                    break;
                case 3://30 minutes
                    appt.ReminderSet = true;
                    appt.ReminderMinutesBeforeStart = 30;
                    break;
                case 4://45 minutes
                    appt.ReminderSet = true;
                    appt.ReminderMinutesBeforeStart = 45;
                    break;
                case 5://1 hour
                    appt.ReminderSet = true;
                    appt.ReminderMinutesBeforeStart = 60;
                    break;
            }

            appt.AllDayEvent = MainForm.b_AllDayEvent;

            // Update commits the item to the calendar; the saved flag is set only after it
            // returns.
            appt.Update();

            MainForm.b_AppIsSaved = true;
        }
    }
}
