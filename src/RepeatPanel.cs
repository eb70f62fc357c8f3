/*
 * Shows a full-screen panel with a kinetic radio list of the five repeat choices and Save and
 * Cancel buttons. The radio list reports each pick through SetRadioField into m_Index. Save copies
 * that index and its label into MainForm and the main panel's repeat row; Cancel only returns.
 * UpdateOption pushes m_Index back into the list, so the last choice is selected when the panel is
 * shown again. Painting and button presses work as on the contacts panel: a full-screen back
 * buffer, and a button fires only on release over the button that was pressed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using System.IO;

namespace DaldeTro
{
    public class RepeatPanel : Panel
    {
        /// <summary>
        /// Base list geometry for a 240-pixel-wide screen; SetVGAMode adjusts the y position and
        /// doubles all of these on wider screens.
        /// </summary>
        private int c_POS_ROLL_X = 12;
        private int c_POS_ROLL_Y = 60;
        private int c_DIM_ROLL_X = 217;
        private int c_DIM_ROLL_Y = 175;
        private int c_ITEM_HEIGHT = 35;
        private int c_MAX_VELOCITY;
        private int c_STEP_VELOCITY;
        /// <summary>
        /// Static, so a new RepeatPanel replaces the list that any earlier one used.
        /// </summary>
        private static KRadioControl k_RadioList;

        /// <summary>
        /// Index of the last picked option, 0 to 4, in the order of m_RepeatValue; SaveAppointment
        /// on the contacts panel maps it to a recurrence type.
        /// </summary>
        public int m_Index;

        private Bitmap m_backBufferBitmap = null;
        private Graphics m_backBuffer = null;
        private Bitmap m_backgroundImg = null;
        private IImage m_ImgRadioPressed;
        private IImage m_ImgRadioIcon;
        private IImage m_ImgRadio_ON;
        private IImage m_ImgRadio_OFF;
        private IImage m_ImgSaveButtonUp;
        private IImage m_ImgSaveButtonDown;
        private IImage m_ImgCancelButtonUp;
        private IImage m_ImgCancelButtonDown;

        private List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();

        MyTransparentButton ab_SaveButton;
        MyTransparentButton ab_CancelButton;

        /// <summary>
        /// Calls run in order of need: the size comes before the back buffer, the geometry before
        /// the list is built, and the images before the list and buttons take them. The list also
        /// takes the background loaded by CreateBackBuffer.
        /// </summary>
        public RepeatPanel()
        {
            this.Size = new Size(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "RepeatForm";
            SetVGAMode();
            CreateBackBuffer();
            LoadImageFile();
            CreateRadioButtonList();


            ab_SaveButton = new MyTransparentButton();
            ab_SaveButton.Size(10, MainForm.m_ButtonPosY, 36, 36);
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_SaveButton.ButtonReleased += new EventHandler(ab_SaveButton_Click);
            ButtonContainer.Add(ab_SaveButton);

            ab_CancelButton = new MyTransparentButton();
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;
            ab_CancelButton.ButtonReleased += new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);
        }
        /// <summary>
        /// Wide skins place the list at y 70 and others at y 65. Above 240 pixels of width
        /// everything doubles and the scroll speeds rise, so a non-wide skin at 480 wide puts the
        /// list at (24, 130), 434 by 350, with 70-pixel rows.
        /// </summary>
        private void SetVGAMode()
        {
            if (MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_ROLL_Y = 70;
            }
            else
            {
                c_POS_ROLL_Y = 65;
            }
            if (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width > 240)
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
        private void CreateBackBuffer()
        {
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.repeat.jpg");
            m_backBufferBitmap = new Bitmap(this.Size.Width, this.Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }
        private void LoadImageFile()
        {
            IImagingFactory imgFactory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            string m_skinPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\Skins\" + MainForm.m_PathSkin;

            // If any of the eight skin images fails to load, the panel shows an error and exits
            // the application.
            try
            {
                imgFactory.CreateImageFromFile(m_skinPath + @"\button.bar.over.png", out m_ImgRadioPressed);
                imgFactory.CreateImageFromFile(m_skinPath + @"\icon.repeat.png", out m_ImgRadioIcon);
                imgFactory.CreateImageFromFile(m_skinPath + @"\radio.selected.png", out m_ImgRadio_ON);
                imgFactory.CreateImageFromFile(m_skinPath + @"\radio.unselected.png", out m_ImgRadio_OFF);
                imgFactory.CreateImageFromFile(m_skinPath + @"\save.button.png", out m_ImgSaveButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\save.button.over.png", out m_ImgSaveButtonDown);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.png", out m_ImgCancelButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.over.png", out m_ImgCancelButtonDown);
            }
            catch
            {
                System.Windows.Forms.MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                System.Windows.Forms.Application.Exit();
            }
        }
        /// <summary>
        /// Adds exactly the first five entries of MainForm.m_RepeatValue between BeginUpdate and
        /// EndUpdate, so the picked row index equals the repeat index stored on Save.
        /// </summary>
        private void CreateRadioButtonList()
        {
            this.SuspendLayout();

            k_RadioList = new KRadioControl();
            k_RadioList.Location = new Point(c_POS_ROLL_X, c_POS_ROLL_Y);
            k_RadioList.Width = c_DIM_ROLL_X;
            k_RadioList.Height = c_DIM_ROLL_Y;
            k_RadioList.ItemWidth = c_DIM_ROLL_X;
            k_RadioList.ItemHeight = c_ITEM_HEIGHT;
            k_RadioList.MaxVelocity = c_MAX_VELOCITY;
            k_RadioList.StepVelocity = c_STEP_VELOCITY;
            k_RadioList.ScaleToVGA = MainForm.c_SCALE_TOVGA;
            k_RadioList.ScrollBarColor = MyTool.ArrayValueToColor(MainForm.resRepeatScrollbar);
            k_RadioList.TextNormalColor = MyTool.ArrayValueToColor(MainForm.resRepeatTextNormal);
            k_RadioList.TextSelectedColor = MyTool.ArrayValueToColor(MainForm.resRepeatTextSelected);
            k_RadioList.SetBackgroundImage = m_backgroundImg;
            k_RadioList.OnPickField += new PickerEventHandler(SetRadioField);
            this.Controls.Add(k_RadioList);

            k_RadioList.BeginUpdate();
            for (int i = 0; i < 5; i++)
            {
                k_RadioList.AddItem(MainForm.m_RepeatValue[i], m_ImgRadioPressed, m_ImgRadioIcon, m_ImgRadio_ON, m_ImgRadio_OFF);
            }
            k_RadioList.EndUpdate();

            this.ResumeLayout(false);
        }

        #region Redefined standard method
        /// <summary>
        /// Empty so the background is never erased separately; OnPaint draws the whole panel.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        /// <summary>
        /// There is no loading state here: background, title and buttons are drawn into the back
        /// buffer, then copied to the screen in one call.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                m_backBuffer.DrawImage(m_backgroundImg, new Rectangle(0, 0, this.Size.Width, this.Size.Height),
                            new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height), GraphicsUnit.Pixel);
            }

            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_RepeatTitle, MainForm.c_SCALE_TOVGA);

            foreach (MyTransparentButton b in ButtonContainer)
            {
                b.Render(m_backBuffer);
            }
            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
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
        /// A button fires only if released over itself while pressed; a release elsewhere clears
        /// the pressed state, so dragging off cancels the press.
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

        #region Kinetic Radio Control

        /// <summary>
        /// The radio control passes the picked row index as the sender, unboxed here to int.
        /// </summary>
        public void SetRadioField(object sender)
        {
            m_Index = (int)sender;

        }
        /// <summary>
        /// Makes the list select m_Index again, so the stored choice is shown when the panel is
        /// reopened.
        /// </summary>
        public void UpdateOption()
        {
            k_RadioList.SetIndex(m_Index);
        }

        #endregion Kinetic Radio Control
        /// <summary>
        /// Reads the index from MainForm.formRepeat and stores it and its label in MainForm. It
        /// then updates the text of the main panel's repeat row and returns to the main panel.
        /// </summary>
        private void ab_SaveButton_Click(object sender, EventArgs e)
        {
            MainForm.m_RepeatIndex = MainForm.formRepeat.m_Index;
            MainForm.m_RepeatParam = MainForm.m_RepeatValue[MainForm.m_RepeatIndex];
            MainPanel.itemSetRepeat.Param1 = MainForm.m_RepeatParam;
            MainForm.ShowPanel(PanelName.Main);
        }

        /// <summary>
        /// Returns to the main panel without touching MainForm's repeat settings.
        /// </summary>
        private void ab_CancelButton_Click(object sender, EventArgs e)
        {
            MainForm.ShowPanel(PanelName.Main);
        }
    }
}
