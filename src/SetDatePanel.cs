/*
 * Shows a full-screen date-and-time picker for one appointment and keeps its result in static
 * MainForm fields. Five scrolling pickers (day, month, hour, five-minute step, half-hour duration)
 * all raise OnPick into SetDateField. SetDateField checks the day against the month, infers the
 * year unless the user changed it by hand, and rebuilds the date and time-range texts that OnPaint
 * draws. UpdateOption loads the stored MainForm values into the pickers. Save copies the working
 * m_Temp* values back into MainForm, while Cancel leaves MainForm untouched. Every frame is drawn
 * into one back-buffer bitmap and then copied to the screen.
 */
using System;
using System.IO;
using System.Collections.Generic;

using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.WindowsMobile.Status;

namespace DaldeTro
{
    public class SetDatePanel : Panel
    {
        /// <summary>
        /// Holds the time-range text hidden while all-day is on, so turning all-day off can restore
        /// it.
        /// </summary>
        private string m_PreviousTimeParam;
        /// <summary>
        /// The all-day flag and the date and time texts, shared and on the main panel's item, as
        /// they were when the panel opened; Cancel puts them back.
        /// </summary>
        private bool m_OpenAllDay;
        private string[] m_OpenTexts;
        /// <summary>
        /// Set by the year buttons and cleared by Save and Cancel. While it is true, a pick does
        /// not overwrite m_TempYear with the inferred year.
        /// </summary>
        private bool b_YearChangedManually;

        /// <summary>
        /// Layout and scrolling values. InitializeComponent overwrites them per skin and then
        /// doubles most of them in place on screens wider than 240 pixels.
        /// </summary>
        private int c_MAX_VELOCITY;
        private int c_STEP_VELOCITY;
        private int c_POS_TEXT_X = 18;
        private int c_POS_TEXT_Y = 63;
        private int c_POS_TEXT_OFFSET_Y = 18;
        private int c_POS_TEXT_X_RIGHT = 225;
        private int c_POS_TEXT_ALLDAY_Y = 117;
        private int c_POS_TEXT_ALLDAY_IMAGE_Y = 110;

        private int c_POS_TEXTYEAR_X = 105;
        private int c_POS_TEXTYEAR_Y = 103;

        private int c_POS_ROLL_Y = 185;
        private int c_DIM_ROLL_Y = 135;
        private int c_ITEM_HEIGHT = 27;

        private int c_IMAGE_YEAR_POS_X = 90;
        private int c_IMAGE_YEAR_POS_Y = 155;
        private int c_BUTTON_YEAR_POS_Y = 154;
        private int c_IMAGE_YEAR_DIM_X = 62;
        private int c_IMAGE_YEAR_DIM_Y = 22;

        /// <summary>
        /// These are static, so they are shared by every SetDatePanel, and each InitializeComponent
        /// call replaces them.
        /// </summary>
        private static KListControl k_DaysList;
        private static KListControl k_MonthList;
        private static KListControl k_HourList;
        private static KListControl k_MinList;
        private static KListControl k_DurationList;
        /// <summary>
        /// Working values shown on screen. MainForm receives them only in ab_SaveButton_Click.
        /// </summary>
        private int m_TempDay;
        private int m_TempMonth;
        private int m_TempHour;
        private int m_TempMin;
        private int m_TempDurationHours;
        private int m_TempDurationMinutes;
        private int m_TempYear;

        /// <summary>
        /// OnPaint draws every frame into m_backBuffer, a Graphics over m_backBufferBitmap, and
        /// then copies the bitmap to the screen in one step.
        /// </summary>
        private Bitmap m_backBufferBitmap;
        private Graphics m_backBuffer;
        private Bitmap m_backgroundImg;

        private Bitmap m_ImgPicker01;
        private Bitmap m_ImgPicker02;
        private Bitmap m_ImgPicker03;
        private Bitmap m_ImgPicker04;
        private Bitmap m_ImgPicker05;

        private IImage m_ImgTextYear;
        private IImage m_ImgSaveButtonUp;
        private IImage m_ImgSaveButtonDown;
        private IImage m_ImgCancelButtonUp;
        private IImage m_ImgCancelButtonDown;
        private IImage m_ImgIncYearButton;
        private IImage m_ImgDecYearButton;
        private IImage m_ImgAllDayButtonON;
        private IImage m_ImgAllDayButtonOFF;

        /// <summary>
        /// Holds the buttons in the order they are drawn and hit-tested by OnPaint, OnMouseDown and
        /// OnMouseUp.
        /// </summary>
        private List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();
        private MyTransparentButton ab_SaveButton;
        private MyTransparentButton ab_CancelButton;
        private MyTransparentButton ab_IncYearButton;
        private MyTransparentButton ab_DecYearButton;
        private MyTransparentButton ab_AllDayButton;

        /// <summary>
        /// Stays false during the first SetDateField call from the constructor's UpdateOption, so
        /// that call does not invalidate. After that, every SetDateField repaints the panel.
        /// </summary>
        private bool b_forceInvalidate;

        public SetDatePanel()
            : base()
        {
            // The size must be set before CreateBackBuffer, which sizes the back buffer from
            // this.Size.
            this.Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "DateForm";

            InitializeComponent();
            CreateBackBuffer();

            #region LOAD IMAGES
            // Creates the COM imaging factory from its class id. Skin images are read from the
            // Skins folder beside the executing assembly.
            IImagingFactory skinFactory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            string skinPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Skins\\" + MainForm.m_PathSkin;
            try
            {
                skinFactory.CreateImageFromFile(skinPath + "\\save.button.png", out m_ImgSaveButtonUp);
                skinFactory.CreateImageFromFile(skinPath + "\\save.button.over.png", out m_ImgSaveButtonDown);
                skinFactory.CreateImageFromFile(skinPath + "\\cancel.button.png", out m_ImgCancelButtonUp);
                skinFactory.CreateImageFromFile(skinPath + "\\cancel.button.over.png", out m_ImgCancelButtonDown);
                skinFactory.CreateImageFromFile(skinPath + "\\set.year.inc.png", out m_ImgIncYearButton);
                skinFactory.CreateImageFromFile(skinPath + "\\set.year.dec.png", out m_ImgDecYearButton);
                skinFactory.CreateImageFromFile(skinPath + "\\allday.on.png", out m_ImgAllDayButtonON);
                skinFactory.CreateImageFromFile(skinPath + "\\allday.off.png", out m_ImgAllDayButtonOFF);
                skinFactory.CreateImageFromFile(skinPath + "\\set.year.text.png", out m_ImgTextYear);
            }
            catch
            {
                // If any image fails to load, the app shows an error and exits rather than running
                // with missing images.
                MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                Application.Exit();
            }
            #endregion

            #region ALL DATE BUTTON
            ab_AllDayButton = new MyTransparentButton();
            // Button positions are in base units. The buttons scale them themselves through
            // ScaleToVGA, which is why c_POS_TEXT_ALLDAY_IMAGE_Y and c_BUTTON_YEAR_POS_Y are not
            // doubled.
            ab_AllDayButton.Size(168, c_POS_TEXT_ALLDAY_IMAGE_Y, 57, 28);
            ab_AllDayButton.ImageUp = m_ImgAllDayButtonOFF;
            ab_AllDayButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_AllDayButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_AllDayButton.ButtonReleased += new EventHandler(ab_SetAllDay_Click);
            ButtonContainer.Add(ab_AllDayButton);
            #endregion

            #region YEAR BUTTON
            ab_IncYearButton = new MyTransparentButton();
            ab_IncYearButton.Size(61, c_BUTTON_YEAR_POS_Y, 24, 24);
            ab_IncYearButton.ImageUp = m_ImgIncYearButton;
            ab_IncYearButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_IncYearButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_IncYearButton.ButtonReleased += new EventHandler(ab_IncYear_Click);
            ButtonContainer.Add(ab_IncYearButton);

            ab_DecYearButton = new MyTransparentButton();
            ab_DecYearButton.Size(153, c_BUTTON_YEAR_POS_Y, 24, 24);
            ab_DecYearButton.ImageUp = m_ImgDecYearButton;
            ab_DecYearButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_DecYearButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_DecYearButton.ButtonReleased += new EventHandler(ab_DecYear_Click);
            ButtonContainer.Add(ab_DecYearButton);
            #endregion

            #region SAVE BUTTON
            ab_SaveButton = new MyTransparentButton();
            ab_SaveButton.Size(10, MainForm.m_ButtonPosY, 36, 36);
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_SaveButton.ButtonReleased += new EventHandler(ab_SaveButton_Click);
            ButtonContainer.Add(ab_SaveButton);
            #endregion

            #region CANCEL BUTTON
            ab_CancelButton = new MyTransparentButton();
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;
            ab_CancelButton.ButtonReleased += new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);
            #endregion

            // Fills the pickers and texts from the stored MainForm values.
            UpdateOption();
        }

        /// <summary>
        /// Chooses layout values for skins whose name ends in WQVGA or WVGA versus other skins. On
        /// screens wider than 240 pixels it then doubles them in place, so it must run only once
        /// per instance. It builds the five pickers, each padded with two blank items at both ends.
        /// Days are 1 to 31, hours are zero-padded 00 to 23, and minutes run 00 to 55 in steps of
        /// 5. Durations run +0 to +12 in half hours; whole values get ",0" appended, for example
        /// "+1,0", and halves are printed by Convert.ToString.
        /// </summary>
        private void InitializeComponent()
        {
            if (MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_TEXT_Y = 63;
                c_POS_TEXT_OFFSET_Y = 18;
                c_POS_TEXT_X_RIGHT = 225;
                c_POS_TEXT_ALLDAY_Y = 117;
                c_POS_TEXT_ALLDAY_IMAGE_Y = 110;

                c_POS_TEXTYEAR_Y = 103;

                c_POS_ROLL_Y = 185;
                c_DIM_ROLL_Y = 135;
                c_ITEM_HEIGHT = 27;

                c_IMAGE_YEAR_POS_Y = 155;
                c_BUTTON_YEAR_POS_Y = 154;
                c_IMAGE_YEAR_DIM_X = 62;
                c_IMAGE_YEAR_DIM_Y = 22;
            }
            else
            {
                c_POS_TEXT_Y = 55;
                c_POS_TEXT_OFFSET_Y = 15;
                c_POS_TEXT_X_RIGHT = 225;
                c_POS_TEXT_ALLDAY_Y = 97;
                c_POS_TEXT_ALLDAY_IMAGE_Y = 91;
                c_POS_ROLL_Y = 157;
                c_DIM_ROLL_Y = 120;
                c_ITEM_HEIGHT = 24;

                c_POS_TEXTYEAR_Y = 99;

                c_IMAGE_YEAR_POS_Y = 131;
                c_BUTTON_YEAR_POS_Y = 130;
                c_IMAGE_YEAR_DIM_X = 62;
                c_IMAGE_YEAR_DIM_Y = 22;
            }

            if (Screen.PrimaryScreen.Bounds.Width > 240)
            {
                c_MAX_VELOCITY = 12;
                c_STEP_VELOCITY = 3;
                c_POS_TEXT_X *= 2;
                c_POS_TEXT_Y *= 2;
                c_POS_TEXT_X_RIGHT *= 2;
                c_POS_ROLL_Y *= 2;
                c_DIM_ROLL_Y *= 2;
                c_ITEM_HEIGHT *= 2;
                c_IMAGE_YEAR_POS_X *= 2;
                c_IMAGE_YEAR_POS_Y *= 2;
                c_IMAGE_YEAR_DIM_X *= 2;
                c_IMAGE_YEAR_DIM_Y *= 2;
                c_POS_TEXT_OFFSET_Y *= 2;
                c_POS_TEXT_ALLDAY_Y *= 2;
                c_POS_TEXTYEAR_X *= 2;
                c_POS_TEXTYEAR_Y *= 2;
            }
            else
            {
                c_MAX_VELOCITY = 6;
                c_STEP_VELOCITY = 1;
            }

            Font m_font = new Font("Tahoma", 12, FontStyle.Bold);
            m_TempYear = DateTime.Now.Year;

            m_ImgPicker01 = MyTool.LoadBitmap(MainForm.m_PathSkin, "picker_01.png");
            m_ImgPicker02 = MyTool.LoadBitmap(MainForm.m_PathSkin, "picker_02.png");
            m_ImgPicker03 = MyTool.LoadBitmap(MainForm.m_PathSkin, "picker_03.png");
            m_ImgPicker04 = MyTool.LoadBitmap(MainForm.m_PathSkin, "picker_04.png");
            m_ImgPicker05 = MyTool.LoadBitmap(MainForm.m_PathSkin, "picker_05.png");

            this.SuspendLayout();
            // 
            // k_DaysList
            // 
            k_DaysList = new KListControl();
            k_DaysList.Location = new Point(12 * MainForm.c_SCALE_TOVGA, c_POS_ROLL_Y);
            k_DaysList.Width = 40 * MainForm.c_SCALE_TOVGA;
            k_DaysList.Height = c_DIM_ROLL_Y;
            k_DaysList.ItemWidth = 40 * MainForm.c_SCALE_TOVGA;
            k_DaysList.ItemHeight = c_ITEM_HEIGHT;
            k_DaysList.MaxVelocity = c_MAX_VELOCITY;
            k_DaysList.StepVelocity = c_STEP_VELOCITY;
            k_DaysList.SetBgImage = m_ImgPicker01;
            k_DaysList.Font = m_font;
            k_DaysList.ForeColor = MyTool.ArrayValueToColor(MainForm.resDateTextPicker);
            k_DaysList.OnPick += new PickerEventHandler(this.SetDateField);

            this.Controls.Add(k_DaysList);
            k_DaysList.BeginUpdate();
            k_DaysList.AddItem(" ");
            k_DaysList.AddItem(" ");
            for (Int16 m_Cnt = 1; m_Cnt < 32; m_Cnt++)
            {
                k_DaysList.AddItem(Convert.ToString(m_Cnt, 10));
            }
            k_DaysList.AddItem(" ");
            k_DaysList.AddItem(" ");
            k_DaysList.EndUpdate();

            // 
            // k_MonthList
            // 
            k_MonthList = new KListControl();
            k_MonthList.Location = new Point(52 * MainForm.c_SCALE_TOVGA, c_POS_ROLL_Y);
            k_MonthList.Width = 50 * MainForm.c_SCALE_TOVGA;
            k_MonthList.Height = c_DIM_ROLL_Y;
            k_MonthList.ItemWidth = 50 * MainForm.c_SCALE_TOVGA;
            k_MonthList.ItemHeight = c_ITEM_HEIGHT;
            k_MonthList.MaxVelocity = c_MAX_VELOCITY;
            k_MonthList.StepVelocity = c_STEP_VELOCITY;
            k_MonthList.SetBgImage = m_ImgPicker02;
            k_MonthList.Font = m_font;
            k_MonthList.ForeColor = MyTool.ArrayValueToColor(MainForm.resDateTextPicker);
            k_MonthList.OnPick += new PickerEventHandler(this.SetDateField);

            this.Controls.Add(k_MonthList);
            k_MonthList.BeginUpdate();
            k_MonthList.AddItem(" ");
            k_MonthList.AddItem(" ");
            for (Int16 m_Cnt = 0; m_Cnt < 12; m_Cnt++)
            {
                k_MonthList.AddItem(MainForm.m_MonthsValue[m_Cnt]);
            }
            k_MonthList.AddItem(" ");
            k_MonthList.AddItem(" ");
            k_MonthList.EndUpdate();

            // 
            // k_HourList
            // 
            k_HourList = new KListControl();
            k_HourList.Location = new Point(102 * MainForm.c_SCALE_TOVGA, c_POS_ROLL_Y);
            k_HourList.Width = 40 * MainForm.c_SCALE_TOVGA;
            k_HourList.Height = c_DIM_ROLL_Y;
            k_HourList.ItemWidth = 40 * MainForm.c_SCALE_TOVGA;
            k_HourList.ItemHeight = c_ITEM_HEIGHT;
            k_HourList.MaxVelocity = c_MAX_VELOCITY;
            k_HourList.StepVelocity = c_STEP_VELOCITY;
            k_HourList.SetBgImage = m_ImgPicker03;
            k_HourList.Font = m_font;
            k_HourList.ForeColor = MyTool.ArrayValueToColor(MainForm.resDateTextPicker);
            k_HourList.OnPick += new PickerEventHandler(this.SetDateField);

            this.Controls.Add(k_HourList);
            k_HourList.BeginUpdate();
            k_HourList.AddItem(" ");
            k_HourList.AddItem(" ");
            for (Int16 m_Cnt = 0; m_Cnt < 24; m_Cnt++)
            {
                if (m_Cnt < 10)
                {
                    k_HourList.AddItem("0" + Convert.ToString(m_Cnt, 10));
                }
                else
                {
                    k_HourList.AddItem(Convert.ToString(m_Cnt, 10));
                }
            }
            k_HourList.AddItem(" ");
            k_HourList.AddItem(" ");
            k_HourList.EndUpdate();


            // 
            // k_MinList
            // 
            k_MinList = new KListControl();
            k_MinList.Location = new Point(142 * MainForm.c_SCALE_TOVGA, c_POS_ROLL_Y);
            k_MinList.Width = 40 * MainForm.c_SCALE_TOVGA;
            k_MinList.Height = c_DIM_ROLL_Y;
            k_MinList.ItemWidth = 40 * MainForm.c_SCALE_TOVGA;
            k_MinList.ItemHeight = c_ITEM_HEIGHT;
            k_MinList.MaxVelocity = c_MAX_VELOCITY;
            k_MinList.StepVelocity = c_STEP_VELOCITY;
            k_MinList.SetBgImage = m_ImgPicker04;
            k_MinList.Font = m_font;
            k_MinList.ForeColor = MyTool.ArrayValueToColor(MainForm.resDateTextPicker);
            k_MinList.OnPick += new PickerEventHandler(this.SetDateField);

            this.Controls.Add(k_MinList);
            k_MinList.BeginUpdate();
            k_MinList.AddItem(" ");
            k_MinList.AddItem(" ");
            for (Int16 m_Cnt = 0; m_Cnt <= 55; m_Cnt += 5)
            {
                if (m_Cnt < 10)
                {
                    k_MinList.AddItem("0" + Convert.ToString(m_Cnt, 10));
                }
                else
                {
                    k_MinList.AddItem(Convert.ToString(m_Cnt, 10));
                }
            }
            k_MinList.AddItem(" ");
            k_MinList.AddItem(" ");

            k_MinList.EndUpdate();

            // 
            // k_DurationList
            // 
            k_DurationList = new KListControl();
            k_DurationList.Location = new Point(182 * MainForm.c_SCALE_TOVGA, c_POS_ROLL_Y);
            k_DurationList.Width = 48 * MainForm.c_SCALE_TOVGA;
            k_DurationList.Height = c_DIM_ROLL_Y;
            k_DurationList.ItemWidth = 48 * MainForm.c_SCALE_TOVGA;
            k_DurationList.ItemHeight = c_ITEM_HEIGHT;
            k_DurationList.MaxVelocity = c_MAX_VELOCITY;
            k_DurationList.StepVelocity = c_STEP_VELOCITY;
            k_DurationList.SetBgImage = m_ImgPicker05;
            k_DurationList.Font = new Font("Tahoma", 10, FontStyle.Regular);
            k_DurationList.ForeColor = MyTool.ArrayValueToColor(MainForm.resDateTextPicker);
            k_DurationList.OnPick += new PickerEventHandler(this.SetDateField);

            this.Controls.Add(k_DurationList);
            k_DurationList.BeginUpdate();
            k_DurationList.AddItem(" ");
            k_DurationList.AddItem(" ");
            for (float m_Cnt = 0; m_Cnt <= 12; m_Cnt += 0.5f)
            {
                if (m_Cnt % 1 > 0)
                {
                    k_DurationList.AddItem("+" + Convert.ToString(m_Cnt));
                }
                else
                {
                    k_DurationList.AddItem("+" + Convert.ToString(m_Cnt) + ",0");
                }
            }
            k_DurationList.AddItem(" ");
            k_DurationList.AddItem(" ");
            k_DurationList.EndUpdate();

            k_DurationList.SetIndex(0);

            this.ResumeLayout(false);
        }

        /// <summary>
        /// Loads the background image and allocates a screen-sized back buffer that OnPaint reuses
        /// on every frame.
        /// </summary>
        void CreateBackBuffer()
        {
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.datetime.jpg");
            m_backBufferBitmap = new Bitmap(this.Size.Width, this.Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }


        /// <summary>
        /// Left empty so the default background erase does not flash before OnPaint copies the full
        /// back buffer.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                // Stretches the background image to the full panel whatever its pixel size.
                m_backBuffer.DrawImage(m_backgroundImg, 
                    new Rectangle(0, 0, this.Size.Width, this.Size.Height), 
                    new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height), 
                    GraphicsUnit.Pixel);
            }

            Font m_font = new Font("Tahoma", 12, FontStyle.Bold);
            SolidBrush m_FontBrush = new SolidBrush(Color.White);

            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_DateTimeTitle, MainForm.c_SCALE_TOVGA);

            m_font.Dispose();
            m_FontBrush.Dispose();
            m_font = new Font("Tahoma", 10, FontStyle.Bold);
            m_FontBrush = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resDateTextDescriptions));

            SizeF m_txtWidth;

            #region RENDERING IMAGES
            // IImage.Draw works on a device context. The HDC must be released before m_backBuffer
            // is used again for DrawString.
            IntPtr imageHandle = m_backBuffer.GetHdc();
            // The last two values are position plus size, that is, the right and bottom edges
            // rather than a width and height.
            Rectangle destRectImage = new Rectangle(c_IMAGE_YEAR_POS_X, c_IMAGE_YEAR_POS_Y,
                c_IMAGE_YEAR_POS_X + c_IMAGE_YEAR_DIM_X, c_IMAGE_YEAR_POS_Y + c_IMAGE_YEAR_DIM_Y);
            m_ImgTextYear.Draw(imageHandle, ref destRectImage, IntPtr.Zero);
            m_backBuffer.ReleaseHdc(imageHandle);
            #endregion

            m_backBuffer.DrawString(MainForm.m_Date, m_font, m_FontBrush, c_POS_TEXT_X, c_POS_TEXT_Y);
            m_backBuffer.DrawString(MainForm.m_Time, m_font, m_FontBrush, c_POS_TEXT_X, c_POS_TEXT_Y + c_POS_TEXT_OFFSET_Y);
            m_backBuffer.DrawString(MainForm.m_AllDay, m_font, m_FontBrush, c_POS_TEXT_X, c_POS_TEXT_ALLDAY_Y);
            // Draws the year over the year image, offset 2 base units down and scaled for VGA.
            m_backBuffer.DrawString(Convert.ToString(m_TempYear), m_font, m_FontBrush, c_POS_TEXTYEAR_X, c_IMAGE_YEAR_POS_Y + (2 * MainForm.c_SCALE_TOVGA));

            m_font.Dispose();
            m_FontBrush.Dispose();
            m_font = new Font("Tahoma", 10, FontStyle.Regular);
            m_FontBrush = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resDateTextDetails));

            // The date and time texts are right-aligned: each is measured and placed so that it
            // ends at c_POS_TEXT_X_RIGHT.
            m_txtWidth = e.Graphics.MeasureString(MainForm.m_DateParam, m_font);
            m_backBuffer.DrawString(MainForm.m_DateParam, m_font, m_FontBrush, c_POS_TEXT_X_RIGHT - m_txtWidth.Width, c_POS_TEXT_Y);
            m_txtWidth = e.Graphics.MeasureString(MainForm.m_TimeParam, m_font);
            m_backBuffer.DrawString(MainForm.m_TimeParam, m_font, m_FontBrush, c_POS_TEXT_X_RIGHT - m_txtWidth.Width, c_POS_TEXT_Y + c_POS_TEXT_OFFSET_Y);

            m_font.Dispose();
            m_FontBrush.Dispose();

            foreach (MyTransparentButton btn in ButtonContainer)
            {
                btn.Render(m_backBuffer);
            }

            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }

        /// <summary>
        /// A touch inside a button marks it pressed, vibrating for 40 if vibration is enabled. The
        /// action itself waits for OnMouseUp.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);


            // A 1x1 rectangle at the touch point turns the hit test into a rectangle intersection.
            Rectangle screenInput = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton btn in ButtonContainer)
            {
                if (btn.Bounds.IntersectsWith(screenInput))
                {
                    if (MainForm.m_bVibrationON)
                    {
                        LED PPC_LED = new LED();
                        PPC_LED.Vibrate(40);
                    }
                    btn.Pressed = true;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// A button fires only if the touch is released inside it and it was pressed. Releasing
        /// elsewhere clears the pressed state of every other button, so dragging off a button
        /// cancels it.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            Rectangle screenInput = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton btn in ButtonContainer)
            {
                if (btn.Bounds.IntersectsWith(screenInput))
                {
                    if (btn.Pressed)
                    {
                        btn.MouseReleased();
                        btn.Pressed = false;
                        this.Invalidate();
                    }
                }
                else
                {
                    btn.Pressed = false;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// Pickers call this with themselves as sender, and code inside the panel calls it with
        /// null. Picker ListIndex values are read as 1-based positions among the real items. For
        /// example, day 15 reads as 15, March reads as 3, hour 09 reads as 10, and minute 05 reads
        /// as 2. If the day does not fit the month, the date text becomes the error message and the
        /// time text is cleared, and the m_Temp* fields keep their last valid values.
        /// </summary>
        public void SetDateField(Object sender)
        {
            if (!CheckDate(k_DaysList.ListIndex, k_MonthList.ListIndex, m_TempYear))
            {
                MainForm.m_DateParam = MainForm.m_MsgErrDate;
                MainForm.m_TimeParam = "";
            }
            else
            {
                int i; int m; int n;
                string m_TempMinString, m_EndMinString;
                // Year inference runs only for real picks when the year was not set by hand. A
                // month earlier than the current one moves the date to next year. For example, in
                // October, picking March (index 3) gives 3 - 1 < 10 - 1, so next year is used.
                // Picking October keeps this year.
                if (sender != null && !this.b_YearChangedManually)
                {
                    if (k_MonthList.ListIndex - 1 < DateTime.Now.Month - 1)
                    {
                        m_TempYear = DateTime.Now.Year + 1;
                    }
                    else
                    {
                        m_TempYear = DateTime.Now.Year;
                    }
                }

                // MyTool.TrovaGiorno's result indexes MainForm.m_DaysValue to give the weekday text
                // in "<weekday> <day> <month>, <year>".
                i = MyTool.TrovaGiorno(k_DaysList.ListIndex, k_MonthList.ListIndex, m_TempYear);
                MainForm.m_DateParam = MainForm.m_DaysValue[i] + " " + k_DaysList.ListIndex + " " +
                MainForm.m_MonthsValue[k_MonthList.ListIndex - 1] + ", " + Convert.ToString(m_TempYear);
                m_TempDay = k_DaysList.ListIndex;
                m_TempMonth = k_MonthList.ListIndex;
                // Duration index k means (k - 1) * 30 minutes: hours = (k - 1) / 2, plus 30
                // minutes when k is even. For example, index 4 gives 1 h 30. Any index outside 1
                // to 25 keeps the previous duration.
                switch (k_DurationList.ListIndex)
                {
                    case 1:
                        m_TempDurationHours = 0;
                        m_TempDurationMinutes = 0;
                        break;
                    case 2:
                        m_TempDurationHours = 0;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 3:
                        m_TempDurationHours = 1;
                        m_TempDurationMinutes = 0;
                        break;
                    case 4:
                        m_TempDurationHours = 1;
                        m_TempDurationMinutes = (1* 30);
                        break;
                    case 5:
                        m_TempDurationHours = 2;
                        m_TempDurationMinutes = 0;
                        break;
                    case 6:
                        m_TempDurationHours = 2;
                        m_TempDurationMinutes = (1* 30);
                        break;
                    case 7:
                        m_TempDurationHours = 3;
                        m_TempDurationMinutes = 0;
                        break;
                    case 8:
                        m_TempDurationHours = 3;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 9:
                        m_TempDurationHours = 4;
                        m_TempDurationMinutes = 0;
                        break;
                    case 10:
                        m_TempDurationHours = 4;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 11:
                        m_TempDurationHours = 5;
                        m_TempDurationMinutes = 0;
                        break;
                    case 12:
                        m_TempDurationHours = 5;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 13:
                        m_TempDurationHours = 6;
                        m_TempDurationMinutes = 0;
                        break;
                    case 14:
                        m_TempDurationHours = 6;
                        m_TempDurationMinutes =(1 * 30);
                        break;
                    case 15:
                        m_TempDurationHours = 7;
                        m_TempDurationMinutes = 0;
                        break;
                    case 16:
                        m_TempDurationHours = 7;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 17:
                        m_TempDurationHours = 8;
                        m_TempDurationMinutes = 0;
                        break;
                    case 18:
                        m_TempDurationHours = 8;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 19:
                        m_TempDurationHours = 9;
                        m_TempDurationMinutes = 0;
                        break;
                    case 20:
                        m_TempDurationHours = 9;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 21:
                        m_TempDurationHours = 10;
                        m_TempDurationMinutes = 0;
                        break;
                    case 22:
                        m_TempDurationHours = 10;
                        m_TempDurationMinutes = (1 * 30);
                        break;
                    case 23:
                        m_TempDurationHours = 11;
                        m_TempDurationMinutes = 0;
                        break;
                    case 24:
                        m_TempDurationHours = 11;
                        m_TempDurationMinutes = (1 *30);
                        break;
                    case 25:
                        m_TempDurationHours = 12;
                        m_TempDurationMinutes = 0;
                        break;
                }
                m_TempHour = k_HourList.ListIndex - 1;
                m_TempMin = (k_MinList.ListIndex - 1) * 5;
                m = m_TempHour + m_TempDurationHours;
                n = m_TempMin + m_TempDurationMinutes;

                // The end minute carries at most one hour, because both parts are below 60. The
                // end hour wraps past midnight but the day is not advanced. For example, 22:45
                // plus index 4 gives m = 23 and n = 75, then n = 15 and m = 24, then m = 0, so the
                // text is "22:45 - 0:15".
                if (n >= 60)
                {
                    n -= 60;
                    m++;
                }
                if (m >= 24)
                {
                    m -= 24;
                }

                // Minutes are zero-padded to two digits, but hours are not, so 9:05 is shown as
                // "9:05".
                m_TempMinString = "";
                m_EndMinString = "";
                if (m_TempMin < 10)
                {
                    m_TempMinString += "0";
                }
                if (n < 10)
                {
                    m_EndMinString += "0";
                }

                m_TempMinString += Convert.ToString(m_TempMin);
                m_EndMinString += Convert.ToString(n);
                // While all-day is on, the range is kept aside and the all-day label stays shown.
                m_PreviousTimeParam = Convert.ToString(m_TempHour) + ":" + m_TempMinString + " - " + Convert.ToString(m) + ":" + m_EndMinString;
                MainForm.m_TimeParam = MainForm.b_AllDayEvent ? MainForm.m_AllDay : m_PreviousTimeParam;
            }
            if (b_forceInvalidate)
            {
                this.Invalidate();
            }
        }
        /// <summary>
        /// Here g is the day, m the 1-based month and a the year. Only February and the 30-day
        /// months 4, 6, 9 and 11 can fail. February allows 29 when MyTool.Bisestile(a) is true and
        /// 28 otherwise. Every other month accepts any day, which the day picker caps at 31.
        /// </summary>
        private bool CheckDate(int g, int m, int a)
        {
            bool possible = true;
            switch (m)
            {
                case 2:
                    if (MyTool.Bisestile(a))
                    {
                        if (g > 29) possible = false;
                    }
                    else
                    {
                        if (g > 28) possible = false;
                    }
                    break;
                case 4:
                    if (g > 30) possible = false;
                    break;
                case 6:
                    if (g > 30) possible = false;
                    break;
                case 9:
                    if (g > 30) possible = false;
                    break;
                case 11:
                    if (g > 30) possible = false;
                    break;
            }
            return possible;
        }

        /// <summary>
        /// Keeps the all-day flag and the texts for Cancel, then positions each picker from the
        /// stored MainForm day, month, hour, minute, duration and year. Minutes are reduced to a
        /// five-minute step by integer division, for example 37 / 5 = 7. SetIndex is called after
        /// ListIndex is assigned. The texts are then rebuilt with a null sender, so the stored
        /// year is kept rather than inferred.
        /// </summary>
        public void UpdateOption()
        {
            m_OpenAllDay = MainForm.b_AllDayEvent;
            m_OpenTexts = new string[] { MainForm.m_DateParam, MainForm.m_TimeParam,
                MainPanel.itemSetDateTime.Param1, MainPanel.itemSetDateTime.Param2 };
            k_DaysList.ListIndex = MainForm.m_Day - 1;
            k_MonthList.ListIndex = MainForm.m_Month - 1;
            k_HourList.ListIndex = MainForm.m_Hour;
            k_MinList.ListIndex = (MainForm.m_Minute / 5);
            // One duration row per half hour, starting at zero.
            k_DurationList.ListIndex = (MainForm.m_DurationHours * 60 + MainForm.m_DurationMinutes) / 30;
            m_TempYear = MainForm.m_Year;

            k_DaysList.SetIndex(k_DaysList.ListIndex);
            k_MonthList.SetIndex(k_MonthList.ListIndex);
            k_HourList.SetIndex(k_HourList.ListIndex);
            k_MinList.SetIndex(k_MinList.ListIndex);
            k_DurationList.SetIndex(k_DurationList.ListIndex);

            SetDateField(null);
            // Set only after the first SetDateField call, so later picks and year changes repaint
            // the panel.
            b_forceInvalidate = true;
        }

        /// <summary>
        /// Publishes the working values to MainForm and to the main panel's date/time item, marks
        /// the app as unsaved, and returns to the main panel. A day that the month does not have
        /// keeps the panel open, showing the error text, and publishes nothing.
        /// </summary>
        void ab_SaveButton_Click(object sender, EventArgs e)
        {
            if (!CheckDate(k_DaysList.ListIndex, k_MonthList.ListIndex, m_TempYear))
                return;
            MainForm.b_AppIsSaved = false;
            this.b_YearChangedManually = false;
            MainPanel.itemSetDateTime.Param1 = MainForm.m_DateParam;
            MainPanel.itemSetDateTime.Param2 = MainForm.m_TimeParam;
            MainForm.m_Day = m_TempDay;
            MainForm.m_Month = m_TempMonth;
            MainForm.m_Hour = m_TempHour;
            MainForm.m_Minute = m_TempMin;
            MainForm.m_DurationHours = m_TempDurationHours;
            MainForm.m_DurationMinutes = m_TempDurationMinutes;
            MainForm.m_Year = m_TempYear;
            MainForm.ShowPanel(PanelName.Main);
        }

        /// <summary>
        /// Discards the working values: MainForm keeps its stored date, which UpdateOption reloads,
        /// and the all-day flag and the texts go back to how they were when the panel opened.
        /// </summary>
        void ab_CancelButton_Click(object sender, EventArgs e)
        {
            this.b_YearChangedManually = false;
            if (MainForm.b_AllDayEvent != m_OpenAllDay)
                ab_SetAllDay_Click(null, null);
            MainForm.m_DateParam = m_OpenTexts[0];
            MainForm.m_TimeParam = m_OpenTexts[1];
            MainPanel.itemSetDateTime.Param1 = m_OpenTexts[2];
            MainPanel.itemSetDateTime.Param2 = m_OpenTexts[3];
            MainForm.ShowPanel(PanelName.Main);
        }

        /// <summary>
        /// Flips the all-day flag. Turning it on stores the current time text, shows the all-day
        /// label in its place, pushes both texts to the main panel's item at once, and disables all
        /// five pickers. Turning it off restores the stored time text and re-enables the pickers.
        /// </summary>
        void ab_SetAllDay_Click(object sender, EventArgs e)
        {
            MainForm.b_AllDayEvent = !MainForm.b_AllDayEvent;
            if (MainForm.b_AllDayEvent)
            {
                ab_AllDayButton.ImageUp = m_ImgAllDayButtonON;
                m_PreviousTimeParam = MainForm.m_TimeParam;
                MainForm.m_TimeParam = MainForm.m_AllDay;
                MainPanel.itemSetDateTime.Param1 = MainForm.m_DateParam;
                MainPanel.itemSetDateTime.Param2 = MainForm.m_TimeParam;
                k_DaysList.Enabled = false;
                k_DaysList.Invalidate();
                k_MonthList.Enabled = false;
                k_MonthList.Invalidate();
                k_HourList.Enabled = false;
                k_HourList.Invalidate();
                k_MinList.Enabled = false;
                k_MinList.Invalidate();
                k_DurationList.Enabled = false;
                k_DurationList.Invalidate();
            }
            else
            {
                MainForm.m_TimeParam = m_PreviousTimeParam;
                ab_AllDayButton.ImageUp = m_ImgAllDayButtonOFF;
                k_DaysList.Enabled = true;
                k_DaysList.Invalidate();
                k_MonthList.Enabled = true;
                k_MonthList.Invalidate();
                k_HourList.Enabled = true;
                k_HourList.Invalidate();
                k_MinList.Enabled = true;
                k_MinList.Invalidate();
                k_DurationList.Enabled = true;
                k_DurationList.Invalidate();
            }
            this.Invalidate();
        }

        /// <summary>
        /// Lowers the year, stopping at 1902. It marks the year as manual so later picks keep it,
        /// and rebuilds the texts, which repaints once b_forceInvalidate is set.
        /// </summary>
        void ab_DecYear_Click(object sender, EventArgs e)
        {
            if (this.m_TempYear > 1902)
            {
                m_TempYear--;
                b_YearChangedManually = true;
                SetDateField(null);
            }
        }

        /// <summary>
        /// Raises the year with no upper limit. Like the decrement button, it marks the year as
        /// manual and rebuilds the texts.
        /// </summary>
        void ab_IncYear_Click(object sender, EventArgs e)
        {
                m_TempYear++;
                b_YearChangedManually = true;
                SetDateField(null);
        }
    }
}
