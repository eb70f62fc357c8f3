/*
 * Runs the main entry screen as a full-screen panel: two text boxes for subject and place that
 * show greyed hint text, a scrolling list of five rows that open the date, repeat, category, alarm
 * and note panels, and five skinned buttons that the panel draws itself. The constructor sets the
 * layout for the skin and scale, then creates the text boxes, the back buffer, the images, the
 * list and the buttons, in that order. Painting goes to an off-screen bitmap, and mouse down and
 * mouse up do the hit testing for the drawn buttons, including a hold on Cancel that jumps to the
 * Today screen. Save reads the text boxes and the option values held in MainForm, writes a new
 * appointment through PocketOutlook, and remembers the subject, date and time so a repeated save
 * can be spotted.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Assemblies;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using Microsoft.WindowsMobile.PocketOutlook;

namespace DaldeTro
{
    public class MainPanel : Panel
   {
        #region Variables

        #region Constant Member Variables
        /// <summary>
        /// These are layout values in base pixels and are changed at run time: SetVGAMode
        /// overwrites some of them for the skin and then multiplies all of them in place by
        /// MainForm.c_SCALE_TOVGA, so it must run exactly once per instance.
        /// </summary>
        private int c_POS_TEXT_X = 12;
        private int c_POS_TEXT_Y = 60;
        private int c_OFFSET_TEXT = 32;
        private int c_POS_TEXT_X_RIGHT = 205;
        private int c_OFFSET_INTERLINE_1 = 16;
        private int c_OFFSET_INTERLINE_2 = 14;
        private int c_POS_INPUTBOX1_X = 25;
        private int c_POS_INPUTBOX1_Y = 60;
        private int c_POS_INPUTBOX2_X = 25;
        private int c_POS_INPUTBOX2_Y = 102;
        /// <summary>
        /// This field is never assigned, so it stays 0 and scaling keeps it 0; the input box images
        /// are therefore drawn from the left edge.
        /// </summary>
        private int c_POS_INPUTBOX_IMAGE1_X;
        private int c_POS_INPUTBOX_IMAGE1_Y = 50;
        private int c_POS_INPUTBOX_IMAGE1_W = 232;
        private int c_POS_INPUTBOX_IMAGE1_H = 38;
        private int c_POS_INPUTBOX_IMAGE2_X;
        private int c_POS_INPUTBOX_IMAGE2_Y = 92;
        private int c_POS_INPUTBOX_IMAGE2_W = 232;
        private int c_POS_INPUTBOX_IMAGE2_H = 38;
        private int c_POS_SIP1_Y = 54;
        private int c_POS_SIP2_Y = 96;
        private int c_POS_ROLL_X = 8;
        private int c_POS_ROLL_Y = 140;
        private int c_DIM_ROLL_X = 225;
        /// <summary>
        /// c_DIM_ROLL_Y, c_MAX_VELOCITY and c_STEP_VELOCITY have no initializer; SetVGAMode gives
        /// them their values before the constructor hands them to the list control.
        /// </summary>
        private int c_DIM_ROLL_Y;
        private int c_ITEM_HEIGHT = 42;
        private int c_MAX_VELOCITY;
        private int c_STEP_VELOCITY;
        #endregion

        // vars in case needed to restore appointment
        private string m_OldSubject;
        /// <summary>
        /// Together with m_OldSubject, these hold the subject, date string and time string of the
        /// last appointment written. They start null, so the first save after start-up is always
        /// treated as a change.
        /// </summary>
        private string m_OldDate;
        private string m_OldTime;

        // buffer for background drawing
        Graphics m_backBuffer;
        /// <summary>
        /// This is a panel-sized bitmap that m_backBuffer draws into. CreateBackBuffer makes it,
        /// and it needs the panel size that InitializeComponent sets.
        /// </summary>
        Bitmap m_backBufferBitmap;

        // background image
        Bitmap m_backgroundImg;

        // images
        IImage m_ImgMainDouble;
        /// <summary>
        /// The constructor loads these skin images through the imaging factory. m_ImgMainDouble is
        /// shared as the background of all five list rows, and m_ImgInputBox is drawn twice on
        /// every paint, once behind each text box.
        /// </summary>
        IImage m_ImgInputBox;
        IImage m_ImgSaveButtonUp;
        IImage m_ImgSaveButtonDown;
        IImage m_ImgCancelButtonUp;
        IImage m_ImgCancelButtonDown;
        IImage m_ImgMenuButtonUp;
        IImage m_ImgMenuButtonDown;
        IImage m_ImgSIPButtonUp;

        Button pb_SaveButton = new Button(); // new save
        /// <summary>
        /// These are public and static so that other code can read the typed subject and place;
        /// each new MainPanel replaces them.
        /// </summary>
        public static TextBox tb_Subject;
        public static TextBox tb_Location;

        MyTransparentButton ab_SaveButton;
        MyTransparentButton ab_CancelButton;
        MyTransparentButton ab_MenuButton;
        MyTransparentButton ab_SIPButton1;
        MyTransparentButton ab_SIPButton2;

        /// <summary>
        /// Every drawn button is kept here. OnPaint renders them in this order, and both mouse
        /// handlers hit-test against each one.
        /// </summary>
        List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();

        /// <summary>
        /// This is the soft keyboard. Focus on either text box turns it on, the SIP buttons toggle
        /// it, and every list row turns it off before showing its panel.
        /// </summary>
        InputPanel sip = new InputPanel();

        /// <summary>
        /// The list and its rows are static, so UpdateTextButton always works on the most recently
        /// built list.
        /// </summary>
        private static KMainMenuControl k_MainMenuList;
        public static KMainMenuItem itemSetDateTime;
        public static KMainMenuItem itemSetRepeat;
        public static KMainMenuItem itemSetCategories;
        public static KMainMenuItem itemSetAlarm;
        public static KMainMenuItem itemSetNote;
        
        
        // Catch to know on which field the user is operating
        public int m_Index = 0;
        /// <summary>
        /// The timer fires once after 1500 ms of holding Cancel. OnMouseDown starts it, and either
        /// a release on Cancel or the tick itself stops it.
        /// </summary>
        Timer m_HoldTimer = new Timer();
        #endregion

        #region Constructor

        /// <summary>
        /// Builds the whole screen once. The option panels created later are added to this panel's
        /// parent, not to this panel.
        /// </summary>
        public MainPanel()
        {
            // Order matters here. SetVGAMode must come first because the text boxes take their
            // positions from the scaled values, and CreateBackBuffer must follow
            // InitializeComponent because it sizes the bitmap from this.Size.
            SetVGAMode();
 
            InitializeComponent();

            // create backbuffer for background drawing
            CreateBackBuffer();

            // timer to know if user hold click on close
            m_HoldTimer.Interval = 1500;
            m_HoldTimer.Enabled = false;
            // The timer stays off until a press lands on Cancel.
            m_HoldTimer.Tick += new EventHandler(m_HoldTimer_Tick);

            // Creates the COM imaging factory by its class id; the IImage objects it returns are
            // drawn onto a device context in OnPaint.
            IImagingFactory pImgFactory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            // Skins live in a Skins folder beside the executable. The folder name comes from
            // MainForm.m_PathSkin, whose ending also chose the layout in SetVGAMode.
            string pathimage = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Skins\\" + MainForm.m_PathSkin;
            // A failure in any of the nine loads goes to the catch below, which tells the user and
            // asks the application to exit.
            try
            {
                pImgFactory.CreateImageFromFile(pathimage + "\\button.bar.png", out m_ImgMainDouble);
                pImgFactory.CreateImageFromFile(pathimage + "\\input.box.png", out m_ImgInputBox);
                pImgFactory.CreateImageFromFile(pathimage + "\\save.button.png", out m_ImgSaveButtonUp);
                pImgFactory.CreateImageFromFile(pathimage + "\\save.button.over.png", out m_ImgSaveButtonDown);
                pImgFactory.CreateImageFromFile(pathimage + "\\cancel.button.png", out m_ImgCancelButtonUp);
                pImgFactory.CreateImageFromFile(pathimage + "\\cancel.button.over.png", out m_ImgCancelButtonDown);
                pImgFactory.CreateImageFromFile(pathimage + "\\menu.button.png", out m_ImgMenuButtonUp);
                pImgFactory.CreateImageFromFile(pathimage + "\\menu.button.over.png", out m_ImgMenuButtonDown);
                pImgFactory.CreateImageFromFile(pathimage + "\\sip.button.png", out m_ImgSIPButtonUp);
           }
           catch
           {
               MessageBox.Show("Image files not found, probably you have installed a version not adapted to our device. Please contact us at www.calendar-support.example", MainForm.m_AppName);
               Application.Exit();
            }

            // Create control for main menu & add to form
            k_MainMenuList = new KMainMenuControl();
            // Position and size come from SetVGAMode and are already scaled. For example, with a
            // factor of 2 on a wide skin, rows of 42 base pixels become 84.
            k_MainMenuList.Location = new Point(c_POS_ROLL_X, c_POS_ROLL_Y);
            k_MainMenuList.Width = c_DIM_ROLL_X;
            k_MainMenuList.Height = c_DIM_ROLL_Y;
            k_MainMenuList.ItemWidth = c_DIM_ROLL_X;
            k_MainMenuList.ItemHeight = c_ITEM_HEIGHT;
            k_MainMenuList.MaxVelocity = c_MAX_VELOCITY;
            k_MainMenuList.StepVelocity = c_STEP_VELOCITY;
            k_MainMenuList.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            k_MainMenuList.ScrollBarColor = MyTool.ArrayValueToColor(MainForm.resMainScrollBar);
            // Picking a row calls SetMainMenuField with the row index passed as the sender.
            k_MainMenuList.OnPickField += new PickerEventHandler(SetMainMenuField);
            // add the picker list to this form
            this.Controls.Add(k_MainMenuList);
            // Rows are added in a fixed order: date/time, repeat, categories, alarm, note. The
            // switch in SetMainMenuField maps indices 0 to 4 to that same order, so reorder both
            // together.
            k_MainMenuList.BeginUpdate();
            // Add 5 styled items to list
            itemSetDateTime = new KMainMenuItem(k_MainMenuList);
            itemSetDateTime.Text1 = MainForm.m_Date;
            itemSetDateTime.Text2 = MainForm.m_Time;
            itemSetDateTime.m_TextColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextButtons));
            itemSetDateTime.Param1 = MainForm.m_DateParam;
            itemSetDateTime.Param2 = MainForm.m_TimeParam;
            itemSetDateTime.m_TextParamColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextDetails));
            // Only the date/time row is multiline, and only it gets a second parameter, the time
            // string.
            itemSetDateTime.Multiline = true;
            itemSetDateTime.ImgNormal = m_ImgMainDouble;
            k_MainMenuList.AddItem(itemSetDateTime);

            itemSetRepeat = new KMainMenuItem(k_MainMenuList);
            itemSetRepeat.Text1 = MainForm.m_Repeat;
            itemSetRepeat.m_TextColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextButtons));
            itemSetRepeat.Param1 = MainForm.m_RepeatParam;
            itemSetRepeat.m_TextParamColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextDetails));
            itemSetRepeat.Multiline = false;
            itemSetRepeat.ImgNormal = m_ImgMainDouble;
            k_MainMenuList.AddItem(itemSetRepeat);

            itemSetCategories = new KMainMenuItem(k_MainMenuList);
            itemSetCategories.Text1 = MainForm.m_Categories;
            itemSetCategories.m_TextColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextButtons));
            itemSetCategories.Param1 = MainForm.m_CategoriesParam;
            itemSetCategories.m_TextParamColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextDetails));
            itemSetCategories.Multiline = false;
            itemSetCategories.ImgNormal = m_ImgMainDouble;
            k_MainMenuList.AddItem(itemSetCategories);


            itemSetAlarm = new KMainMenuItem(k_MainMenuList);
            itemSetAlarm.Text1 = MainForm.m_Alarm;
            itemSetAlarm.m_TextColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextButtons));
            itemSetAlarm.Param1 = MainForm.m_AlarmParam;
            itemSetAlarm.m_TextParamColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextDetails));
            itemSetAlarm.Multiline = false;
            itemSetAlarm.ImgNormal = m_ImgMainDouble;
            k_MainMenuList.AddItem(itemSetAlarm);

            // The note row gets no Param1 here, and UpdateTextButton never sets one either.
            itemSetNote = new KMainMenuItem(k_MainMenuList);
            itemSetNote.Text1 = MainForm.m_Note;
            itemSetNote.m_TextColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextButtons));
            itemSetNote.m_TextParamColor = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resMainTextDetails));
            itemSetNote.Multiline = false;
            itemSetNote.ImgNormal = m_ImgMainDouble;
            k_MainMenuList.AddItem(itemSetNote);

            k_MainMenuList.EndUpdate();

            // Save
            ab_SaveButton = new MyTransparentButton();
            // The buttons use the same numbers for every skin, with ScaleToVGA handed over
            // alongside them. Save sits at x 10, menu at 140 and cancel at 193, all on the row
            // MainForm.m_ButtonPosY.
            ab_SaveButton.Size(10, MainForm.m_ButtonPosY, 36, 36);
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_SaveButton.ButtonReleased += new EventHandler(ab_SaveButton_Click);
            ButtonContainer.Add(ab_SaveButton);

            // Cancel
            ab_CancelButton = new MyTransparentButton();
            // Cancel has two roles: a normal release asks whether to exit, while a hold of 1500 ms
            // goes to the Today screen instead (see OnMouseDown and m_HoldTimer_Tick).
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;
            ab_CancelButton.ButtonReleased += new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);

            // Menu
            ab_MenuButton = new MyTransparentButton();
            ab_MenuButton.Size(140, MainForm.m_ButtonPosY, 36, 36);
            ab_MenuButton.ImageUp = m_ImgMenuButtonUp;
            ab_MenuButton.ImageDown = m_ImgMenuButtonDown;
            ab_MenuButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_MenuButton.SetType = MyTransparentButton.ButtonType.Menu;
            ab_MenuButton.ButtonReleased += new EventHandler(ab_MenuButton_Click);
            ButtonContainer.Add(ab_MenuButton);
            
            // SIP1
            ab_SIPButton1 = new MyTransparentButton();
            // Each SIP button sits at x 198, level with its input box, using the per-skin y set in
            // SetVGAMode. The SIP buttons have no pressed image, and both share one handler that
            // toggles the keyboard.
            ab_SIPButton1.Size(198, c_POS_SIP1_Y, 29, 28);
            ab_SIPButton1.ImageUp = m_ImgSIPButtonUp;
            ab_SIPButton1.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SIPButton1.SetType = MyTransparentButton.ButtonType.SIP;
            ab_SIPButton1.ButtonReleased += new EventHandler(ab_SIPButton_Click);
            ButtonContainer.Add(ab_SIPButton1);

            // SIP2
            ab_SIPButton2 = new MyTransparentButton();
            ab_SIPButton2.Size(198, c_POS_SIP2_Y, 29, 28);
            ab_SIPButton2.ImageUp = m_ImgSIPButtonUp;
            ab_SIPButton2.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SIPButton2.SetType = MyTransparentButton.ButtonType.SIP;
            ab_SIPButton2.ButtonReleased += new EventHandler(ab_SIPButton_Click);
            ButtonContainer.Add(ab_SIPButton2);
        }
       
        /// <summary>
        /// Skin folders ending in WQVGA or WVGA get the taller list (210 base pixels, rows of 42)
        /// and lower input boxes. Any other skin gets a list of 152 with rows of 38, and the boxes
        /// and SIP buttons move up by 5 or 6 pixels.
        /// </summary>
        private void SetVGAMode()
        {
            if ((MainForm.m_PathSkin.EndsWith("WQVGA")) || (MainForm.m_PathSkin.EndsWith("WVGA")))
            {
                c_ITEM_HEIGHT = 42;
                c_POS_ROLL_Y = 140;
                c_DIM_ROLL_Y = 210;

                c_POS_INPUTBOX_IMAGE1_Y = 50;
                c_POS_INPUTBOX_IMAGE2_Y = 92;

                c_POS_INPUTBOX1_X = 25;
                c_POS_INPUTBOX1_Y = 60;
                c_POS_INPUTBOX2_X = 25;
                c_POS_INPUTBOX2_Y = 102;

                c_POS_SIP1_Y = 54;
                c_POS_SIP2_Y = 96;
            }
            else
            {
                c_ITEM_HEIGHT = 38;
                c_POS_ROLL_Y = 125;
                c_DIM_ROLL_Y = 152;

                c_POS_INPUTBOX_IMAGE1_Y = 45;
                c_POS_INPUTBOX_IMAGE2_Y = 86;

                c_POS_INPUTBOX1_X = 25;
                c_POS_INPUTBOX1_Y = 55;
                c_POS_INPUTBOX2_X = 25;
                c_POS_INPUTBOX2_Y = 96;

                c_POS_SIP1_Y = 49;
                c_POS_SIP2_Y = 90;
            }

            // Every layout value is then multiplied in place by the scale factor. For example,
            // with a factor of 2 on a WVGA skin, c_POS_ROLL_Y goes from 140 to 280 and
            // c_DIM_ROLL_Y from 210 to 420; a second call would scale them again.
            c_POS_TEXT_X = c_POS_TEXT_X * MainForm.c_SCALE_TOVGA;
            c_POS_TEXT_Y = c_POS_TEXT_Y * MainForm.c_SCALE_TOVGA;
            c_OFFSET_TEXT = c_OFFSET_TEXT * MainForm.c_SCALE_TOVGA;
            c_POS_TEXT_X_RIGHT = c_POS_TEXT_X_RIGHT * MainForm.c_SCALE_TOVGA;
            c_OFFSET_INTERLINE_1 = c_OFFSET_INTERLINE_1 * MainForm.c_SCALE_TOVGA;
            c_OFFSET_INTERLINE_2 = c_OFFSET_INTERLINE_2 * MainForm.c_SCALE_TOVGA;

            c_POS_ROLL_X = c_POS_ROLL_X * MainForm.c_SCALE_TOVGA;
            c_POS_ROLL_Y = c_POS_ROLL_Y * MainForm.c_SCALE_TOVGA;
            c_DIM_ROLL_X = c_DIM_ROLL_X * MainForm.c_SCALE_TOVGA;
            c_DIM_ROLL_Y = c_DIM_ROLL_Y * MainForm.c_SCALE_TOVGA;
            c_ITEM_HEIGHT = c_ITEM_HEIGHT * MainForm.c_SCALE_TOVGA;

            c_POS_INPUTBOX_IMAGE1_X = c_POS_INPUTBOX_IMAGE1_X * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE1_Y = c_POS_INPUTBOX_IMAGE1_Y * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE1_W = c_POS_INPUTBOX_IMAGE1_W * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE1_H = c_POS_INPUTBOX_IMAGE1_H * MainForm.c_SCALE_TOVGA;

            c_POS_INPUTBOX_IMAGE2_X = c_POS_INPUTBOX_IMAGE2_X * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE2_Y = c_POS_INPUTBOX_IMAGE2_Y * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE2_W = c_POS_INPUTBOX_IMAGE2_W * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX_IMAGE2_H = c_POS_INPUTBOX_IMAGE2_H * MainForm.c_SCALE_TOVGA;

            c_POS_INPUTBOX1_X = c_POS_INPUTBOX1_X * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX1_Y = c_POS_INPUTBOX1_Y * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX2_X = c_POS_INPUTBOX2_X * MainForm.c_SCALE_TOVGA;
            c_POS_INPUTBOX2_Y = c_POS_INPUTBOX2_Y * MainForm.c_SCALE_TOVGA;

            // Scroll speed follows the real screen width, not the skin. A screen wider than 240
            // pixels gets max and step velocity of 50 and 10 instead of 25 and 5.
            if (Screen.PrimaryScreen.Bounds.Width > 240)
            {
                c_MAX_VELOCITY = 50;
                c_STEP_VELOCITY = 10;
            }
            else
            {
                c_MAX_VELOCITY = 25;
                c_STEP_VELOCITY = 5;
            }
        }
  
        /// <summary>
        /// Makes the panel cover the whole screen from the origin. Both text boxes start with
        /// MainForm's hint text in the greyed colour, which is how the focus handlers tell a hint
        /// from real input.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();

            this.Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);

            this.Name = "MainPanel";

            tb_Subject = new TextBox();
            tb_Subject.BorderStyle = BorderStyle.None;
            tb_Subject.Font = new Font("Tahoma", 10.0f, FontStyle.Regular);
            tb_Subject.BackColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextBackground);
            tb_Subject.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextGrayed);
            tb_Subject.Location = new Point(c_POS_INPUTBOX1_X, c_POS_INPUTBOX1_Y);
            tb_Subject.MaxLength = 128;
            tb_Subject.Text = MainForm.m_Subject;
            tb_Subject.Size = new Size(150 * MainForm.c_SCALE_TOVGA, 25 * MainForm.c_SCALE_TOVGA);
            tb_Subject.TabStop = false;
            tb_Subject.GotFocus += new EventHandler(tb_Subject_GotFocus);
            tb_Subject.LostFocus += new EventHandler(tb_Subject_LostFocus);
            this.Controls.Add(tb_Subject);

            tb_Location = new TextBox();
            tb_Location.BorderStyle = BorderStyle.None;
            tb_Location.Font = new Font("Tahoma", 10.0f, FontStyle.Regular);
            tb_Location.BackColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextBackground);
            tb_Location.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextGrayed);
            tb_Location.Location = new Point(c_POS_INPUTBOX2_X, c_POS_INPUTBOX2_Y);
            tb_Location.MaxLength = 128;
            tb_Location.Text = MainForm.m_Location;
            tb_Location.Size = new Size(150 * MainForm.c_SCALE_TOVGA, 25 * MainForm.c_SCALE_TOVGA);
            tb_Location.TabStop = false;
            tb_Location.GotFocus += new EventHandler(tb_Location_GotFocus);
            tb_Location.LostFocus += new EventHandler(tb_Location_LostFocus);
            this.Controls.Add(tb_Location);
            
            this.ResumeLayout(false);
        }

        /// <summary>
        /// When the field is left empty, this puts the hint and the greyed colour back, so the next
        /// GotFocus recognises it as a hint again.
        /// </summary>
        void tb_Subject_LostFocus(object sender, EventArgs e)
        {
            if (tb_Subject.Text.Length == 0)
            {
                tb_Subject.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextGrayed);
                tb_Subject.Text = MainForm.m_Subject;
            }
        }

        /// <summary>
        /// Text equal to the hint is treated as empty: it is cleared and switched to the normal
        /// colour. A user who types exactly the hint gets the same treatment, and Save also rejects
        /// it. Focusing the box also turns the keyboard on.
        /// </summary>
        void tb_Subject_GotFocus(object sender, EventArgs e)
        {
            if (tb_Subject.Text == MainForm.m_Subject)
            {
                tb_Subject.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextNormal);
                tb_Subject.Text = "";
            }
            if (sip.Enabled == false)
            {
                sip.Enabled = true;
            }
        }

        /// <summary>
        /// Follows the same hint rule as the subject, using MainForm.m_Location as the hint.
        /// </summary>
        void tb_Location_LostFocus(object sender, EventArgs e)
        {
            if (tb_Location.Text.Length == 0)
            {
                tb_Location.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextGrayed);
                tb_Location.Text = MainForm.m_Location;
            }
        }

        /// <summary>
        /// Works like tb_Subject_GotFocus with the location hint. SaveAppointment leaves the
        /// location unset when it still equals that hint.
        /// </summary>
        void tb_Location_GotFocus(object sender, EventArgs e)
        {
            if (tb_Location.Text == MainForm.m_Location)
            {
                tb_Location.ForeColor = MyTool.ArrayValueToColor(MainForm.resMainInputTextNormal);
                tb_Location.Text = "";
            }
            if (sip.Enabled == false)
            {
                sip.Enabled = true;
            }
        }

        /// <summary>
        /// Copies the current display strings from MainForm onto the list rows. The note row is
        /// left alone because it carries no parameter.
        /// </summary>
        public void UpdateTextButton()
        {
            itemSetDateTime.Param1 = MainForm.m_DateParam;
            itemSetDateTime.Param2 = MainForm.m_TimeParam;
            itemSetRepeat.Param1 = MainForm.m_RepeatParam;
            itemSetCategories.Param1 = MainForm.m_CategoriesParam;
            itemSetAlarm.Param1 = MainForm.m_AlarmParam;
        }
        #endregion


        #region Events Stuff
        /// <summary>
        /// Loads the background from the skin folder through MyTool and makes a bitmap the size of
        /// the panel. OnPaint draws the background only when it is not null.
        /// </summary>
        void CreateBackBuffer()
        {
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.main.jpg");

            m_backBufferBitmap = new Bitmap(this.Size.Width, this.Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }

        /// <summary>
        /// Skipping the default erase avoids a cleared flash before OnPaint, which covers the whole
        /// area from the buffer.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
            // don't erase background, buffer handles this
        }
 
        /// <summary>
        /// Composes each frame in the back buffer: the stretched background, the title, the two
        /// input box images, then the buttons. The finished bitmap is then copied to the screen in
        /// one DrawImage.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                m_backBuffer.DrawImage(m_backgroundImg, new Rectangle(0, 0, this.Size.Width, this.Size.Height), new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height), GraphicsUnit.Pixel);
            }

            Font myFont = new Font("Tahoma", 12.0f, FontStyle.Bold);
            SolidBrush solidTextBrush = new SolidBrush(Color.White);
            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_MainTitle, MainForm.c_SCALE_TOVGA);

            // The IImage draws need a raw device context. It is released before Render and the
            // final copy, because Graphics drawing on m_backBuffer is not allowed while its HDC is
            // held.
            IntPtr hdc = m_backBuffer.GetHdc();
            Rectangle rcDest;

            // The two boxes differ only in their y: 50 and 92 base pixels on wide skins, 45 and 86
            // otherwise.
            rcDest = new Rectangle(c_POS_INPUTBOX_IMAGE1_X, c_POS_INPUTBOX_IMAGE1_Y,
                  c_POS_INPUTBOX_IMAGE1_X + c_POS_INPUTBOX_IMAGE1_W,
                  c_POS_INPUTBOX_IMAGE1_Y + c_POS_INPUTBOX_IMAGE1_H);
            // first input box
            m_ImgInputBox.Draw(hdc, ref rcDest, IntPtr.Zero);

            rcDest = new Rectangle(c_POS_INPUTBOX_IMAGE2_X, c_POS_INPUTBOX_IMAGE2_Y,
                  c_POS_INPUTBOX_IMAGE2_X + c_POS_INPUTBOX_IMAGE2_W,
                  c_POS_INPUTBOX_IMAGE2_Y + c_POS_INPUTBOX_IMAGE2_H);
            // second input box
            m_ImgInputBox.Draw(hdc, ref rcDest, IntPtr.Zero);

            m_backBuffer.ReleaseHdc(hdc);
            myFont.Dispose();
            solidTextBrush.Dispose();
            
            // The buttons are drawn after the input box images, so they sit on top of them.
            foreach (MyTransparentButton ctrl in ButtonContainer)
            {
                ctrl.Render(m_backBuffer);
            }

            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }

        /// <summary>
        /// Hit-tests a 1x1 rectangle at the touch point against each button's bounds. Every button
        /// hit is marked pressed and repainted, and a hit on Cancel also starts the hold timer.
        /// With vibration on, each hit calls Vibrate(40).
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Rectangle ptRect = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton ctrl in ButtonContainer)
            {
                if (ctrl.Bounds.IntersectsWith(ptRect))
                {
                    if (ctrl.SetType == MyTransparentButton.ButtonType.Cancel)
                    {
                       m_HoldTimer.Enabled = true;
                    }
                    
                    //is vibration On, if so vibrate
                    if (MainForm.m_bVibrationON)
                    {
                        LED led = new LED();
                        led.Vibrate(40);
                    }
                    ctrl.Pressed = true;
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// A release counts only on a button that is under the point and already pressed, so
        /// dragging onto a button from elsewhere does nothing. Buttons not under the point lose
        /// their pressed state, which drops a press dragged off a button.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Rectangle ptRect = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton ctrl in ButtonContainer)
            {
                if (ctrl.Bounds.IntersectsWith(ptRect))
                {
                    if (ctrl.Pressed == true)
                    {
                        // A release on Cancel before 1500 ms stops the timer. After the tick has
                        // run, Pressed is already false, so this branch is skipped and
                        // MouseReleased is not called.
                        if (ctrl.SetType == MyTransparentButton.ButtonType.Cancel)
                        {
                            m_HoldTimer.Enabled = false;
                        }
                        ctrl.MouseReleased();
                        ctrl.Pressed = false;
                        this.Invalidate();

                    }
                }
                else
                {
                    // A press dragged off Cancel also stops its hold timer.
                    if (ctrl.SetType == MyTransparentButton.ButtonType.Cancel)
                    {
                        m_HoldTimer.Enabled = false;
                    }
                    ctrl.Pressed = false;
                    this.Invalidate();
                }
            }
        }

        #endregion Events Stuff
        
        /// <summary>
        /// The list passes the row index boxed as an object, and the cast needs an int. Indices
        /// outside 0 to 4 match no case and open nothing.
        /// </summary>
        public void SetMainMenuField(object sender)
        {
            m_Index = (int)sender;
             switch (m_Index)
             {
                 case 0:
                     SetDate_Click();
                     break;
                 case 1:
                     SetRepeat_Click();
                     break;
                 case 2:
                     SetCategories_Click();
                     break;
                 case 3:
                     SetAlarm_Click();
                     break;
                 case 4:
                     SetNote_Click();
                     break;
             }
        }

        /// <summary>
        /// Each option panel is created on first use, added to this panel's parent, and reused
        /// afterwards. This needs Parent to be set, so the main panel must already be on a form.
        /// The keyboard is turned off before the switch.
        /// </summary>
        private void SetDate_Click()
        {
            if (MainForm.formSetDate == null)
            {
                MainForm.formSetDate = new SetDatePanel();
                this.Parent.Controls.Add(MainForm.formSetDate);
            }
            sip.Enabled = false;
            MainForm.ShowPanel(PanelName.SetDate);
        }
        
        /// <summary>
        /// Uses the same lazy pattern as SetDate_Click, here for the repeat panel.
        /// </summary>
        private void SetRepeat_Click()
        {
            
            sip.Enabled = false;

            if (MainForm.formRepeat == null)
            {
                MainForm.formRepeat = new RepeatPanel();
                this.Parent.Controls.Add(MainForm.formRepeat);
            }
            MainForm.ShowPanel(PanelName.Repeat);
        }
        
        private void SetCategories_Click()
        {
            sip.Enabled = false;

            if (MainForm.formCategories == null)
            {
                MainForm.formCategories = new CategoriesPanel();
                this.Parent.Controls.Add(MainForm.formCategories);
            }
            MainForm.ShowPanel(PanelName.Categories);
        }

        private void SetAlarm_Click()
        {
            sip.Enabled = false;

            if (MainForm.formAlarm == null)
            {
                MainForm.formAlarm = new AlarmPanel();
                this.Parent.Controls.Add(MainForm.formAlarm);
            }
            MainForm.ShowPanel(PanelName.Alarm);
        }

        /// <summary>
        /// Uses the same lazy pattern for the note panel; MainForm.m_NoteParam, read in
        /// SaveAppointment, becomes the appointment body.
        /// </summary>
        private void SetNote_Click()
        {
            sip.Enabled = false;

            if (MainForm.formNote == null)
            {
                MainForm.formNote = new NotePanel();
                this.Parent.Controls.Add(MainForm.formNote);
            }
            MainForm.ShowPanel(PanelName.Note);
        }

        
        /// <summary>
        /// Refuses a subject that is empty or still the hint. Otherwise the result dialog is always
        /// shown, the boxes are emptied and MainForm's values are reset, whether or not anything
        /// was written.
        /// </summary>
        private void ab_SaveButton_Click(object sender, EventArgs e)
        {
            
            if ((tb_Subject.Text == "") || (tb_Subject.Text == MainForm.m_Subject) )
            {
                MessageBox.Show(MainForm.m_MsgErrSubject, MainForm.m_AppName, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
                return;
            }

            string textToshow = null;
            // Only the subject, date string and time string are compared with the last save.
            // Example: saving "Dentist" and pressing Save again unchanged matches all three, so no
            // second appointment is created. An entry that differs only in location, note, repeat,
            // category or alarm also counts as already saved.
            if ((m_OldSubject != tb_Subject.Text) || (m_OldDate != MainForm.m_DateParam) || (m_OldTime != MainForm.m_TimeParam)) 
            {
                SaveAppointment();
                textToshow = MainForm.m_MsgDateSaved;
            }
            else
            {
                textToshow = MainForm.m_MsgDateAlreadySaved;
            }

            if (MainForm.formDialogSend == null)
            {
                MainForm.formDialogSend = new DialogSendPanel();
                this.Parent.Controls.Add(MainForm.formDialogSend);
            }

            MainForm.formDialogSend.TextToShow = textToshow;
            MainForm.ShowPanel(PanelName.DialogSend);

            // Emptying the boxes and focusing the subject prepares a new entry. The subject's
            // GotFocus sees text that differs from the hint and leaves the box empty.
            tb_Subject.Text = "";
            tb_Location.Text = "";
            tb_Subject.Focus();
            
            // Resets MainForm's option values after the dialog has been queued, so the next entry
            // starts from the defaults.
            MainForm.SetDefaultParameters();

        }

        private void ab_CancelButton_Click(object sender, EventArgs e)
        {
            // The default button is No, so simply confirming the box keeps the application
            // running.
            if (MessageBox.Show(MainForm.m_MsgExitProgram, MainForm.m_AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
            {
                System.Windows.Forms.Application.Exit();
            }
        }

        /// <summary>
        /// Runs only while Cancel is held for 1500 ms. Clearing Pressed here makes the later
        /// release in OnMouseUp skip MouseReleased, so no exit question follows the jump to Today.
        /// </summary>
        void m_HoldTimer_Tick(Object sender, EventArgs e)
        {
            MyTool.ShowTodayScreen();
            m_HoldTimer.Enabled = false;
            ab_CancelButton.Pressed = false;
        }

        /// <summary>
        /// Creates the options panel lazily on first use, like the list rows do.
        /// </summary>
        private void ab_MenuButton_Click(object sender, EventArgs e)
        {
            if (MainForm.formOptions == null)
            {
                MainForm.formOptions = new OptionsPanel();
                this.Parent.Controls.Add(MainForm.formOptions);
            }
            MainForm.ShowPanel(PanelName.Options); 
        }

        /// <summary>
        /// Both SIP buttons share this handler, so each press flips the keyboard regardless of
        /// which box it sits beside.
        /// </summary>
        private void ab_SIPButton_Click(object sender, EventArgs e)
        {
            if (sip.Enabled == false)
            {
                sip.Enabled = true;
            }
            else
            {
                sip.Enabled = false;
            }
        }

        /// <summary>
        /// Adds one new appointment to the Outlook store, fills it from the text boxes and
        /// MainForm, and commits it with Update. If MainForm holds an impossible date, such as day
        /// 31 in a 30-day month, the DateTime constructor throws: Update is not reached and the
        /// m_Old values stay as they were.
        /// </summary>
        private void SaveAppointment()
        {
            OutlookSession appOutlook = new OutlookSession();
            Appointment newAppt = appOutlook.Appointments.Items.AddNew();

            // Set the fields of the appointment.
            newAppt.Subject = tb_Subject.Text;
            if (tb_Location.Text != MainForm.m_Location)
            {
                newAppt.Location = tb_Location.Text;
            }
            // Seconds are always 0; year, month, day, hour and minute come from MainForm.
            newAppt.Start = new DateTime(MainForm.m_Year, MainForm.m_Month, MainForm.m_Day, MainForm.m_Hour, MainForm.m_Minute, 0);

            newAppt.Duration = new TimeSpan(MainForm.m_DurationHours, MainForm.m_DurationMinutes, 0);

            newAppt.Body = MainForm.m_NoteParam;

            // m_RepeatIndex 0 means no repeat, 1 daily, 2 weekly, 3 monthly and 4 yearly. Any
            // other value sets no recurrence.
            switch (MainForm.m_RepeatIndex)
            {
                case 1:
                    newAppt.RecurrencePattern.RecurrenceType = Microsoft.WindowsMobile.PocketOutlook.RecurrenceType.Daily;
                    break;
                case 2:
                    newAppt.RecurrencePattern.RecurrenceType = Microsoft.WindowsMobile.PocketOutlook.RecurrenceType.Weekly;
                    // A weekly repeat falls on the start's weekday: a start on a Wednesday sets
                    // only Wednesday in DaysOfWeekMask.
                    switch (newAppt.Start.DayOfWeek)
                    {
                        case System.DayOfWeek.Sunday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Sunday;
                            break;
                        case System.DayOfWeek.Monday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Monday;
                            break;
                        case System.DayOfWeek.Tuesday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Tuesday;
                            break;
                        case System.DayOfWeek.Wednesday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Wednesday;
                            break;
                        case System.DayOfWeek.Thursday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Thursday;
                            break;
                        case System.DayOfWeek.Friday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Friday;
                            break;
                        case System.DayOfWeek.Saturday:
                            newAppt.RecurrencePattern.DaysOfWeekMask = Microsoft.WindowsMobile.PocketOutlook.DaysOfWeek.Saturday;
                            break;
                    }
                    newAppt.RecurrencePattern.NoEndDate = true;
                    break;
                case 3:
                    newAppt.RecurrencePattern.RecurrenceType = Microsoft.WindowsMobile.PocketOutlook.RecurrenceType.Monthly;
                    // A monthly repeat falls on the start's day number; for example, a start on
                    // the 15th repeats on every 15th.
                    newAppt.RecurrencePattern.DayOfMonth = MainForm.m_Day;
                    newAppt.RecurrencePattern.NoEndDate = true;
                    break;
                case 4:
                    newAppt.RecurrencePattern.RecurrenceType = Microsoft.WindowsMobile.PocketOutlook.RecurrenceType.Yearly;
                    newAppt.RecurrencePattern.DayOfMonth = MainForm.m_Day;
                    // A yearly repeat uses the start's day and month, with the month number cast
                    // straight to the Month enum.
                    newAppt.RecurrencePattern.MonthOfYear = (Microsoft.WindowsMobile.PocketOutlook.Month)MainForm.m_Month;
                    newAppt.RecurrencePattern.NoEndDate = true;
                    break;
                case 0:
                    break;
            }
            // The first categories value stands for "no category", so it is stored as an empty
            // string instead.
            if (MainForm.m_CategoriesParam != MainForm.m_CategoriesValue[0])
            {
                newAppt.Categories = MainForm.m_CategoriesParam;
            }
            else
            {
                newAppt.Categories = "";
            }
                
            // The alarm index maps to minutes before start: 1 gives 5, 2 gives 15, 3 gives 30, 4
            // gives 45, 5 gives 60, 6 gives 120, 7 gives 360 and 8 gives 1440, one day. Index 0
            // turns the reminder off, and other values leave the new item's reminder untouched.
            switch (MainForm.m_AlarmIndex)
            {
                case 0:
                    newAppt.ReminderSet = false;
                    break;
                case 1:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 5;
                    break;
                case 2:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 15;
                    break;
                case 3:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 30;
                    break;
                case 4:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 45;
                    break;
                case 5:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 60;
                    break;
                case 6:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 120;
                    break;
                case 7:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 360;
                    break;
                case 8:
                    newAppt.ReminderSet = true;
                    newAppt.ReminderMinutesBeforeStart = 1440;
                    break;
            }
            newAppt.AllDayEvent = MainForm.b_AllDayEvent;
            newAppt.Update();
            // b_AppIsSaved is set only after Update returns, so a throw above leaves it unchanged.
            MainForm.b_AppIsSaved = true;

            // These are recorded after the write so that ab_SaveButton_Click can spot an unchanged
            // second save.
            m_OldSubject = tb_Subject.Text;
            m_OldDate = MainForm.m_DateParam;
            m_OldTime = MainForm.m_TimeParam;
        }

        private void Pippo()
        {
            OutlookSession appOutlook = new OutlookSession();
            Appointment newAppt = new Appointment();

            AppointmentItemCollection itemColl = appOutlook.Appointments.Items;
        }
    }
}
