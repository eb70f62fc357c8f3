/*
 * Builds a full-screen menu panel with five image buttons stacked at fixed scaled offsets, and
 * paints a blended background image and a title bar behind them. Each button's MouseDown stores
 * its index in m_PressedIndex, calls PressedOption to swap in the pressed image, and may vibrate.
 * Its MouseUp sets the same index and calls ReleaseOption before running the action. Most actions
 * end with a MainForm.ShowPanel call. The panel reads static state from MainForm and MainPanel,
 * such as the skin path, scale factor, texts, vibration flag and subject box.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Diagnostics;


namespace DaldeTro
{
    public class OptionsPanel : Panel
    {
        public const byte VK_NONAME = 0xFC;
        public const byte VK_ESC = 0x1B;
        public const byte VK_F4 = 0x73;
        public const byte VK_APP6 = 0xC6;
        public const byte VK_F22 = 0x85;
        public const byte VK_F16 = 0x7F;
        public const byte VK_OFF = 0xDF;


        /// <summary>
        /// Selects the button whose image is swapped: 0, 1, 2, 4 and 5 pick pb_Option1, 2, 3, 5 and
        /// 6 in PressedOption and ReleaseOption, and any other value matches no case.
        /// </summary>
        int m_PressedIndex;
        /// <summary>
        /// These are unscaled sizes that InitializeComponent multiplies once by
        /// MainForm.c_SCALE_TOVGA; with a factor of 2 the buttons become 440 by 70.
        /// </summary>
        int c_BUTTON_WIDTH = 220;
        int c_BUTTON_HEIGHT = 35;
        Bitmap m_ImgNormal;
        Bitmap m_ImgPressed;
        Bitmap m_BackImage;
        Bitmap backBuffer;
        /// <summary>
        /// Loaded through the imaging COM factory rather than as a Bitmap, and drawn straight onto
        /// the paint device context as the title bar.
        /// </summary>
        IImage m_OptionsBarImg;
        MyPictureButton pb_Option1 = new MyPictureButton();
        MyPictureButton pb_Option2 = new MyPictureButton();
        MyPictureButton pb_Option3 = new MyPictureButton();
        MyPictureButton pb_Option5 = new MyPictureButton();
        MyPictureButton pb_Option6 = new MyPictureButton();
        Process myProcess;
        /// <summary>
        /// Compared with the creation time of Settings.txt in ConfigProcess_Exited to decide
        /// whether settings must be reloaded.
        /// </summary>
        DateTime dt_LastWrite;


        /// <summary>
        /// Used by SendKey, which sends a key press followed by a key release.
        /// </summary>
        [DllImport("coredll", SetLastError = true)]
        private static extern void keybd_event(byte bVk, byte bScan, int dwFlags, int dwExtraInfo);



        public OptionsPanel()
        {
            InitializeComponent();
            m_PressedIndex = 0;
        }


        /// <summary>
        /// Must run before any paint or click, since OnPaint and the handlers use the images and
        /// buttons it creates. If options.bar.png fails to load, it shows an error and calls
        /// Application.Exit. Buttons start at y 60 and step 35 unscaled pixels, equal to their
        /// height, so they stack without gaps.
        /// </summary>
        void InitializeComponent()
        {
            this.SuspendLayout();


            c_BUTTON_WIDTH *= MainForm.c_SCALE_TOVGA;
            c_BUTTON_HEIGHT *= MainForm.c_SCALE_TOVGA;
            Size = new Size(Screen.PrimaryScreen.Bounds.Width,Screen.PrimaryScreen.Bounds.Height);
            Location = new Point(0, 0);
            this.Name = "OptionsForm";


            m_ImgNormal = MyTool.LoadBitmap(MainForm.m_PathSkin, "button.bar.menu.png");
            m_ImgPressed = MyTool.LoadBitmap(MainForm.m_PathSkin, "button.bar.menu.over.png");
            m_BackImage = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.alpha.jpg");
            backBuffer = new Bitmap(this.ClientSize.Width, this.ClientSize.Height, System.Drawing.Imaging.PixelFormat.Format32bppRgb);


            IImagingFactory factory;
            factory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            string path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "\\Skins\\" + MainForm.m_PathSkin;
            try
            {
                factory.CreateImageFromFile(path + "\\options.bar.png", out m_OptionsBarImg);
            }
            catch
            {
                MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                Application.Exit();
            }


            pb_Option1.Location = new Point(10*MainForm.c_SCALE_TOVGA, 60*MainForm.c_SCALE_TOVGA);
            pb_Option1.Image = m_ImgNormal;
            pb_Option1.Width = c_BUTTON_WIDTH;
            pb_Option1.Height = c_BUTTON_HEIGHT;
            pb_Option1.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            pb_Option1.m_Text = MainForm.m_TextSendSms;
            pb_Option1.m_BrushNormal = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextNormal));
            pb_Option1.m_BrushSelected = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextSelected));
            this.Controls.Add(pb_Option1);


            pb_Option2.Location = new Point(10 * MainForm.c_SCALE_TOVGA, 95 * MainForm.c_SCALE_TOVGA);
            pb_Option2.Image = m_ImgNormal;
            pb_Option2.Width = c_BUTTON_WIDTH;
            pb_Option2.Height = c_BUTTON_HEIGHT;
            pb_Option2.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            pb_Option2.m_Text = MainForm.m_TextOptions;
            pb_Option2.m_BrushNormal = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextNormal));
            pb_Option2.m_BrushSelected = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextSelected));
            this.Controls.Add(pb_Option2);


            pb_Option3.Location = new Point(10*MainForm.c_SCALE_TOVGA, 130*MainForm.c_SCALE_TOVGA);
            pb_Option3.Image = m_ImgNormal;
            pb_Option3.Width = c_BUTTON_WIDTH;
            pb_Option3.Height = c_BUTTON_HEIGHT;
            pb_Option3.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            pb_Option3.m_Text = MainForm.m_TextAbout;
            pb_Option3.m_BrushNormal = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextNormal));
            pb_Option3.m_BrushSelected = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextSelected));
            this.Controls.Add(pb_Option3);


            pb_Option5.Location = new Point(10 * MainForm.c_SCALE_TOVGA, 165 * MainForm.c_SCALE_TOVGA);
            pb_Option5.Image = m_ImgNormal;
            pb_Option5.Width = c_BUTTON_WIDTH;
            pb_Option5.Height = c_BUTTON_HEIGHT;
            pb_Option5.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            pb_Option5.m_Text = MainForm.m_TextHide;
            pb_Option5.m_BrushNormal = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextNormal));
            pb_Option5.m_BrushSelected = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextSelected));
            this.Controls.Add(pb_Option5);


            pb_Option6.Location = new Point(10 * MainForm.c_SCALE_TOVGA, 200 * MainForm.c_SCALE_TOVGA);
            pb_Option6.Image = m_ImgNormal;
            pb_Option6.Width = c_BUTTON_WIDTH;
            pb_Option6.Height = c_BUTTON_HEIGHT;
            pb_Option6.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            pb_Option6.m_Text = MainForm.m_TextCloseMenu;
            pb_Option6.m_BrushNormal = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextNormal));
            pb_Option6.m_BrushSelected = new SolidBrush(MyTool.ArrayValueToColor(MainForm.resOptionMenuTextSelected));
            this.Controls.Add(pb_Option6);


            pb_Option1.MouseDown += new MouseEventHandler(pb_Option1_MouseDown);
            pb_Option1.MouseUp += new MouseEventHandler(pb_Option1_MouseUp);
            pb_Option2.MouseDown += new MouseEventHandler(pb_Option2_MouseDown);
            pb_Option2.MouseUp += new MouseEventHandler(pb_Option2_MouseUp);
            pb_Option3.MouseDown += new MouseEventHandler(pb_Option3_MouseDown);
            pb_Option3.MouseUp += new MouseEventHandler(pb_Option3_MouseUp);
            pb_Option5.MouseDown += new MouseEventHandler(pb_Option5_MouseDown);
            pb_Option5.MouseUp += new MouseEventHandler(pb_Option5_MouseUp);
            pb_Option6.MouseDown += new MouseEventHandler(pb_Option6_MouseDown);
            pb_Option6.MouseUp += new MouseEventHandler(pb_Option6_MouseUp);


            this.ResumeLayout(false);
        }


        /// <summary>
        /// Left empty so the default background erase does not run; OnPaint covers the whole screen
        /// itself.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }


        protected override void OnPaint(PaintEventArgs e)
        {
            // Gives AlphaBlend a source device context for m_BackImage and is disposed in the
            // finally block.
            Graphics g = Graphics.FromImage(m_BackImage);
            try
            {
                IntPtr dc = e.Graphics.GetHdc();
                IntPtr dc2 = g.GetHdc();
                BlendFunction bf = new BlendFunction();
                bf.BlendOp = PlatformAPIs.AC_SRC_OVER;
                bf.BlendFlags = AC_BLEND.Zero;
                // Constant alpha 235 out of 255 with no per-pixel alpha, so the background is
                // drawn almost opaque and a little of the destination shows through.
                bf.SourceConstantAlpha = 235;
                bf.AlphaFormat = AC_FORMAT.Zero;
                // Stretches the whole background image to the primary screen size, whatever its
                // own size.
                PlatformAPIs.AlphaBlend(dc, 0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height, dc2, 0, 0, m_BackImage.Width, m_BackImage.Height, bf);


                Rectangle rc_Title = new Rectangle(10*MainForm.c_SCALE_TOVGA,35*MainForm.c_SCALE_TOVGA,230*MainForm.c_SCALE_TOVGA,65 * MainForm.c_SCALE_TOVGA);
                m_OptionsBarImg.Draw(dc, ref rc_Title, System.IntPtr.Zero);
                // Both device contexts are released before DrawString, because Graphics drawing
                // calls fail while its HDC is held.
                e.Graphics.ReleaseHdc(dc);
                g.ReleaseHdc(dc2);


                Font titlefont = new Font("Tahoma", 10, FontStyle.Bold);
                SolidBrush titlebrush = new SolidBrush(Color.Black);
                StringFormat sf = new StringFormat();
                sf.Alignment = StringAlignment.Center;
                sf.LineAlignment = StringAlignment.Center;
                // The title text uses the top 25 scaled pixels of the 65-pixel bar rectangle,
                // centred in both directions.
                Rectangle rc = new Rectangle(10 * MainForm.c_SCALE_TOVGA, 35 * MainForm.c_SCALE_TOVGA, 220 * MainForm.c_SCALE_TOVGA, 25 * MainForm.c_SCALE_TOVGA);
                e.Graphics.DrawString(MainForm.m_TextOptions, titlefont, titlebrush, rc, sf);
                titlefont.Dispose();
                titlebrush.Dispose();
                sf.Dispose();
            }
            finally
            {
                g.Dispose();
            }
        }


        #region Tools


        /// <summary>
        /// Every MouseDown handler follows this pattern: set the index, show the pressed image,
        /// then call Vibrate(40) only when MainForm.m_bVibrationON is set.
        /// </summary>
        void pb_Option1_MouseDown(Object sender, EventArgs e)
        {
            m_PressedIndex = 0;
            PressedOption();

            if (MainForm.m_bVibrationON)
            {
                LED m_LED = new LED();
                m_LED.Vibrate(40);
            }
        }


        void pb_Option1_MouseUp(Object sender, EventArgs e)
        {
            // The index is set again so the right button is restored even if another button's
            // MouseDown changed it in between.
            m_PressedIndex = 0;
            ReleaseOption();


            // check subject
            if (MainPanel.tb_Subject.Text == "" || MainPanel.tb_Subject.Text == MainForm.m_Subject)
            {
                // An empty subject, or one still equal to MainForm.m_Subject, counts as unset, and
                // the user goes back to the main panel without reaching contacts.
                MessageBox.Show(MainForm.m_MsgErrSubject, MainForm.m_AppName,
                      MessageBoxButtons.OK, MessageBoxIcon.Warning,
                      MessageBoxDefaultButton.Button1);

                MainForm.ShowPanel(PanelName.Main);
                return;
            }


            // The contacts panel is created once and added to this panel's parent, so later
            // presses reuse the same instance.
            if (MainForm.formContacts == null)
            {
                MainForm.formContacts = new ContactsPanel();
                Parent.Controls.Add(MainForm.formContacts);
            }
            MainForm.ShowPanel(PanelName.Contacts);
        }


        void pb_Option2_MouseDown(Object sender, EventArgs e)
        {
            m_PressedIndex = 1;
            PressedOption();

            if (MainForm.m_bVibrationON)
            {
                LED m_LED = new LED();
                m_LED.Vibrate(40);
            }
        }


        void pb_Option2_MouseUp(Object sender, EventArgs e)
        {
            m_PressedIndex = 1;
            ReleaseOption();


            // The main panel is shown before SetConfig.exe starts, and any failure to start it is
            // swallowed.
            MainForm.ShowPanel(PanelName.Main);


            try
            {
                String appPath = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "/SetConfig.exe";
                myProcess = Process.Start(appPath, "");
                myProcess.EnableRaisingEvents = true;
                myProcess.Exited += new EventHandler(ConfigProcess_Exited);
            }
            catch
            {
                return;
            }
        }


        void ConfigProcess_Exited(Object sender, EventArgs e)
        {
            string path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + "/Settings.txt";
            // Settings and resource strings are reloaded only when the file's creation time
            // differs from dt_LastWrite, and in this order.
            if (System.IO.File.GetCreationTime(path) != dt_LastWrite)
            {
                MyTool.LoadSetupFile();
                MyTool.LoadResStrings();
            }
        }


        void pb_Option3_MouseDown(Object sender, EventArgs e)
        {
            m_PressedIndex = 2;
            PressedOption();

            if (MainForm.m_bVibrationON)
            {
                LED m_LED = new LED();
                m_LED.Vibrate(40);
            }
        }


        void pb_Option3_MouseUp(Object sender, EventArgs e)
        {
            m_PressedIndex = 2;
            ReleaseOption();


            // There is no panel change afterwards, so the menu stays visible once the box closes.
            MessageBox.Show(MainForm.m_AppName + "\nVersion: " + MainForm.AppVersion +"\n\n© 2009 by DraleVia\nwww.dralevia.example", MainForm.m_AppName);
        }


        void pb_Option5_MouseDown(Object sender, EventArgs e)
        {
            m_PressedIndex = 4;
            PressedOption();

            if (MainForm.m_bVibrationON)
            {
                LED m_LED = new LED();
                m_LED.Vibrate(40);
            }
        }


        void pb_Option5_MouseUp(Object sender, EventArgs e)
        {
            m_PressedIndex = 4;
            ReleaseOption();


            // Returns to the main panel first, then calls MyTool.ShowTodayScreen.
            MainForm.ShowPanel(PanelName.Main);
            MyTool.ShowTodayScreen();
        }


        void pb_Option6_MouseDown(Object sender, EventArgs e)
        {
            m_PressedIndex = 5;
            PressedOption();


            if (MainForm.m_bVibrationON)
            {
                LED m_LED = new LED();
                m_LED.Vibrate(40);
            }
        }


        void pb_Option6_MouseUp(Object sender, EventArgs e)
        {
            m_PressedIndex = 5;
            ReleaseOption();


            MainForm.ShowPanel(PanelName.Main);
        }


        //Sends a virtual keystroke
        public static void SendKey(Byte key)
        {
            //Key press
            keybd_event(key, 0, 0, 0);
            //Key release
            keybd_event(key, 0, KeyEvent.KEYEVENTF_KEYUP, 0);
        }


        #endregion


        #region "been acscted button"
            /// <summary>
            /// Clears the pressed flag and restores the normal image for the button chosen by
            /// m_PressedIndex.
            /// </summary>
            public void ReleaseOption()
			{
				switch(m_PressedIndex)
				{
					case 0:
                        pb_Option1.b_Pressed = false;
                        pb_Option1.Image = m_ImgNormal;
						break;
					case 1:
                        pb_Option2.b_Pressed = false;
                        pb_Option2.Image = m_ImgNormal;
						break;
					case 2:
                        pb_Option3.b_Pressed = false;
                        pb_Option3.Image = m_ImgNormal;
						break;
					case 4:
                        pb_Option5.b_Pressed = false;
                        pb_Option5.Image = m_ImgNormal;
						break;
					case 5:
                        pb_Option6.b_Pressed = false;
                        pb_Option6.Image = m_ImgNormal;
						break;
				}
			}
			
			/// <summary>
			/// Mirrors ReleaseOption: it sets the pressed flag and the pressed image for the same
			/// index mapping.
			/// </summary>
			void PressedOption()
			{
				switch(m_PressedIndex)
				{
					case 0:
                        pb_Option1.b_Pressed = true;
                        pb_Option1.Image = m_ImgPressed;
						break;
					case 1:
                        pb_Option2.b_Pressed = true;
                        pb_Option2.Image = m_ImgPressed;
						break;
					case 2:
                        pb_Option3.b_Pressed = true;
                        pb_Option3.Image = m_ImgPressed;
						break;
					case 4:
                        pb_Option5.b_Pressed = true;
                        pb_Option5.Image = m_ImgPressed;
						break;
					case 5:
                        pb_Option6.b_Pressed = true;
                        pb_Option6.Image = m_ImgPressed;
						break;
				}
			}
        #endregion


    }
}
