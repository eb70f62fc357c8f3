/*
 * Shows a full-screen panel where the user picks one of nine alarm options from a kinetic radio
 * list, then confirms with Save or leaves with Cancel. The constructor must run SetVGAMode first,
 * then load the background and images, because the list and both buttons are built from them. The
 * panel paints only its background, title and buttons into a back buffer; the list is a child
 * control. The list reports the chosen index through SetRadioField into m_Index, and Save copies
 * that choice into MainForm and MainPanel before returning to the main panel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;

using System.Timers;

using System.IO;
using System.Reflection;

namespace DaldeTro
{
    public class AlarmPanel : System.Windows.Forms.Panel
    {
        //Atributes
        private int c_POS_ROLL_X = 12;
        /// <summary>
        /// Roll position and size are given for a 240-pixel-wide screen and doubled by SetVGAMode
        /// on wider ones.
        /// </summary>
        private int c_POS_ROLL_Y = 60;
        private int c_DIM_ROLL_X = 217;
        /// <summary>
        /// Filled from MainForm.m_KineticRadioHeight in SetVGAMode.
        /// </summary>
        private int c_DIM_ROLL_Y;
        private int c_ITEM_HEIGHT = 35;

        private int c_MAX_VELOCITY;
        private int c_STEP_VELOCITY;

        //Objects
        public int m_Index;
        /// <summary>
        /// Static, so all AlarmPanel instances share it; each constructor replaces it with a new
        /// list, and UpdateOption acts on the latest one.
        /// </summary>
        private static KRadioControl k_RadioList;
        /// <summary>
        /// The buttons are plain objects that the panel draws and hit tests itself, not child
        /// controls.
        /// </summary>
        private List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();

        //Bitmaps
        private Bitmap m_backBufferBitmap;
        private Graphics m_backBuffer;
        private Bitmap m_backgroundImg;

        //Images
        private IImage m_ImgRadioPressed;
        private IImage m_ImgRadioIcon;
        private IImage m_ImgRadio_ON;
        private IImage m_ImgRadio_OFF;
        private IImage m_ImgSaveButtonUp;
        private IImage m_ImgSaveButtonDown;
        private IImage m_ImgCancelButtonUp;
        private IImage m_ImgCancelButtonDown;
        private MyTransparentButton ab_SaveButton;
        private MyTransparentButton ab_CancelButton;

        public AlarmPanel()
        {
            // Covers the whole primary screen from the top-left corner.
            this.Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "AlarmForm";

            // Set Visual Aspect
            SetVGAMode();

            //// Load Bitmap to backbuffer
            CreateBackBuffer();

            // Load System Image Files
            LoadImageFile();

            //// Create and Set ListBox
            CreateRadioButtonList();

            //// Save Button
            ab_SaveButton = new MyTransparentButton();            
            ab_SaveButton.Size(10,MainForm.m_ButtonPosY, 36, 36);             
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;                        
            // The Save handler runs when the button reports a release; OnMouseUp decides when
            // MouseReleased is called.
            ab_SaveButton.ButtonReleased +=new EventHandler(ab_SaveButton_Click);
            ButtonContainer.Add(ab_SaveButton);

            //// Cancel Button
            ab_CancelButton = new MyTransparentButton();            
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);             
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;                        
            ab_CancelButton.ButtonReleased +=new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);

        }
        
        //Set visual elements to VGA mode
        private void SetVGAMode()
        {
            // Skins whose folder name ends in WQVGA or WVGA place the list 5 pixels lower.
            if (MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_ROLL_Y = 70;
            }
            else
            {
                c_POS_ROLL_Y = 65;
            }
            
            c_DIM_ROLL_Y = MainForm.m_KineticRadioHeight;
            
            // Screens wider than 240 double the positions, sizes and item height and use faster
            // scrolling; e.g. item height 35 becomes 70, and max velocity is 50 instead of 25.
            if (Screen.PrimaryScreen.Bounds.Width > 240)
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
                c_MAX_VELOCITY = 25;
                c_STEP_VELOCITY = 5;
            }
        }

        //Create the memory buffer
        private void CreateBackBuffer()
        {
            // Load Bitmap to BackBuffer
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.alarm.jpg");

            // The buffer covers the full panel, so it must be created after the constructor sets
            // Size.
            m_backBufferBitmap = new Bitmap(
                this.Size.Width,
                this.Size.Height);
            m_backBuffer = System.Drawing.Graphics.FromImage(m_backBufferBitmap);
        }

        //Pick up the images from filesystem and put them in memory
        private void LoadImageFile()
        {
            // The imaging factory object is created by COM activation from its class id, and the
            // images below load through it as IImage.
            IImagingFactory a = (IImagingFactory)Activator.CreateInstance(
                Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));

            string AppPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string AppPicPath = AppPath + "\\Skins\\" + MainForm.m_PathSkin;
            // Any failure loading an image shows an error and exits the application.
            try
            {
                
                a.CreateImageFromFile(AppPicPath + "\\button.bar.over.png", out m_ImgRadioPressed);
                a.CreateImageFromFile(AppPicPath + "\\icon.alarm.png", out m_ImgRadioIcon);
                a.CreateImageFromFile(AppPicPath + "\\radio.selected.png", out m_ImgRadio_ON);
                a.CreateImageFromFile(AppPicPath + "\\radio.unselected.png", out m_ImgRadio_OFF);
                a.CreateImageFromFile(AppPicPath + "\\save.button.png", out m_ImgSaveButtonUp);
                a.CreateImageFromFile(AppPicPath + "\\save.button.over.png", out m_ImgSaveButtonDown);
                a.CreateImageFromFile(AppPicPath + "\\cancel.button.png", out m_ImgCancelButtonUp);
                a.CreateImageFromFile(AppPicPath + "\\cancel.button.over.png", out m_ImgCancelButtonDown);
            }
            catch
            {
                MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                Application.Exit();            
            }            
        }

        //Pick up an Item from Scroll Selector
        private void CreateRadioButtonList()
        {                
            this.SuspendLayout();

            // A new list replaces the static one.
            k_RadioList = new KRadioControl();

            k_RadioList.Location = new Point(c_POS_ROLL_X, c_POS_ROLL_Y);
            k_RadioList.Width = c_DIM_ROLL_X;
            k_RadioList.Height = c_DIM_ROLL_Y;
            k_RadioList.ItemWidth = c_DIM_ROLL_X;
            k_RadioList.ItemHeight = c_ITEM_HEIGHT;

            k_RadioList.MaxVelocity = c_MAX_VELOCITY;
            k_RadioList.StepVelocity = c_STEP_VELOCITY;
            k_RadioList.ScaleToVGA = MainForm.c_SCALE_TOVGA;

            // The panel's own background image is handed to the list.
            k_RadioList.SetBackgroundImage = m_backgroundImg;            
            k_RadioList.ScrollBarColor = MyTool.ArrayValueToColor(MainForm.resAlarmScrollbar);
            k_RadioList.TextNormalColor = MyTool.ArrayValueToColor(MainForm.resAlarmTextNormal);
            k_RadioList.TextSelectedColor = MyTool.ArrayValueToColor(MainForm.resAlarmTextSelected);

            // SetRadioField expects the sender to be a boxed int index.
            k_RadioList.OnPickField += new PickerEventHandler(SetRadioField);

            this.Controls.Add(k_RadioList);

            k_RadioList.BeginUpdate();
            // Adds m_AlarmValue[0] through [8]; Save reads m_AlarmValue at the picked index, so
            // the row order must match this array.
            for (int i = 0; i <= 8; i++)
            {
                k_RadioList.AddItem(MainForm.m_AlarmValue[i], m_ImgRadioPressed, m_ImgRadioIcon, m_ImgRadio_ON,m_ImgRadio_OFF );
            }
            
            k_RadioList.EndUpdate();

            this.ResumeLayout(false);
        }

        #region Overrides
        /// <summary>
        /// Empty so the base class does not clear the panel before the buffered paint.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                // The background is stretched to the full panel size.
                m_backBuffer.DrawImage(m_backgroundImg,
                        new Rectangle(0, 0, this.Size.Width, this.Size.Height),
                        new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height),
                        GraphicsUnit.Pixel);
            }

            // The title and buttons are drawn over the background on every paint, then the frame
            // is copied to the screen once.
            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_AlarmTitle,MainForm.c_SCALE_TOVGA);

            foreach (MyTransparentButton ab in ButtonContainer)
                ab.Render(m_backBuffer);

            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }
        #endregion //Overrides
        #region Mouse Events Handler
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Rectangle evtArea = new Rectangle(e.X, e.Y, 1, 1);
            // Every button whose bounds contain the press point is marked pressed and, if enabled,
            // vibrates.
            foreach (MyTransparentButton ab in ButtonContainer)
            {
                if (ab.Bounds.IntersectsWith(evtArea))
                {
                    // Vibration happens only when the MainForm setting is on.
                    if (MainForm.m_bVibrationON)
                    {
                        LED led = new LED();
                        led.Vibrate(40);
                    }
                    ab.Pressed = true;
                    this.Invalidate();
                }
            }    
        }
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);            
            Rectangle evtArea = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton ab in ButtonContainer)
            {
                if (ab.Bounds.IntersectsWith(evtArea))
                {                    
                    
                    // A release fires the button only if the press also started on it.
                    if (ab.Pressed)
                    {
                        ab.MouseReleased();
                        ab.Pressed = false;
                        this.Invalidate();
                    }
                }
                else
                {
                    //To avoid infinity pressed button
                    ab.Pressed = false;
                    // Releasing outside a button clears its pressed look, so dragging off a button
                    // cancels it.
                    this.Invalidate();
                }
            }    
        }
        #endregion //Mouse Events Handler

        public void SetRadioField(object sender)
        {
            // The sender must be a boxed int; any other type throws here.
            m_Index = (int)sender;
        }

        public void UpdateOption()
        {
            // Pushes m_Index back to the list through SetIndex.
            k_RadioList.SetIndex(m_Index);
        }

        #region Button Event Handler
        private void ab_SaveButton_Click(object sender, EventArgs e)
        {
            //Save your option
            MainForm.m_AlarmIndex = m_Index;
            // m_Index defaults to 0, so saving without a pick stores the first option.
            MainForm.m_AlarmParam = MainForm.m_AlarmValue[MainForm.m_AlarmIndex];
            MainPanel.itemSetAlarm.Param1 = MainForm.m_AlarmParam;
            // Both buttons end by showing the main panel; Cancel leaves all alarm state untouched.
            MainForm.ShowPanel(PanelName.Main);
        }
       
        private void ab_CancelButton_Click(object sender, EventArgs e)
        {
            MainForm.ShowPanel(PanelName.Main);
        }
        #endregion
    }
}
