/*
 * Full-screen panel that lets the user choose one of six appointment categories from a scrolling
 * radio list, then confirm with Save or leave with Cancel. The constructor must size the panel,
 * adjust the layout for the skin and screen width, build the back buffer and load the images
 * before it creates the list, since each step uses the results of the one before. The list reports
 * each pick through SetRadioField into m_Index. Save copies that index and its category text into
 * MainForm and MainPanel, and both buttons return to the main panel. Painting goes through an
 * off-screen bitmap, and touches are hit-tested by hand against the two buttons.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Reflection;
using System.IO;
using Microsoft.WindowsCE.Forms;

namespace DaldeTro
{
    public class CategoriesPanel : Panel
    {
        /// <summary>
        /// Layout of the list in units for a 240-pixel-wide screen. SetVGAMode overrides the y
        /// values and doubles all sizes on wider screens, and it does so before
        /// CreateRadioButtonList reads them.
        /// </summary>
        int c_POS_ROLL_X = 12;
        int c_POS_ROLL_Y = 60;
        int c_DIM_ROLL_X = 217;
        int c_DIM_ROLL_Y = 210;
        int c_ITEM_HEIGHT = 35;
        /// <summary>
        /// Scroll speed limits handed to the list; SetVGAMode always replaces these starting
        /// values.
        /// </summary>
        int c_MAX_VELOCITY = 5;
        int c_STEP_VELOCITY = 1;
        /// <summary>
        /// Static, so every CategoriesPanel shares one list, and UpdateOption acts on the list of
        /// the most recently built panel.
        /// </summary>
        static KRadioControl k_RadioList;

        /// <summary>
        /// Index of the category last picked in the list, 0 to 5. Save reads it through
        /// MainForm.formCategories, so that field must refer to this panel.
        /// </summary>
        public int m_Index;

        /// <summary>
        /// Off-screen image of the whole panel. OnPaint draws into m_backBuffer and then copies
        /// this bitmap to the screen in one call.
        /// </summary>
        Bitmap m_backBufferBitmap;
        Graphics m_backBuffer;
        Bitmap m_backgroundImg;
        IImage m_ImgRadioPressed;
        IImage m_ImgRadioIcon;
        IImage m_ImgRadio_ON;
        IImage m_ImgRadio_OFF;
        IImage m_ImgSaveButtonUp;
        IImage m_ImgSaveButtonDown;
        IImage m_ImgCancelButtonUp;
        IImage m_ImgCancelButtonDown;

        /// <summary>
        /// Buttons that OnPaint draws and the mouse handlers hit-test, in the order they were
        /// added.
        /// </summary>
        List<MyTransparentButton> ButtonContainer = new List<MyTransparentButton>();
        MyTransparentButton ab_SaveButton;
        MyTransparentButton ab_CancelButton;

        public CategoriesPanel()
        {
            // Size is set first because CreateBackBuffer takes its bitmap size from it.
            Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            Location = new Point(0, 0);
            Name = "CategoriesForm";

            // Order matters: SetVGAMode fixes the sizes the list uses, CreateBackBuffer loads the
            // background the list also shows, and LoadImageFile loads the radio and button images
            // before they are handed out.
            SetVGAMode();
            CreateBackBuffer();
            LoadImageFile();
            CreateRadioButtonList();

            // Adding 'Save' button
            ab_SaveButton = new MyTransparentButton();
            // Save and Cancel are set up the same way. They differ only in the first Size argument
            // (10 or 193), their images, their type and their release handler.
            ab_SaveButton.Size(10, MainForm.m_ButtonPosY, 36, 36);
            ab_SaveButton.ImageUp = m_ImgSaveButtonUp;
            ab_SaveButton.ImageDown = m_ImgSaveButtonDown;
            ab_SaveButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;

            ab_SaveButton.SetType = MyTransparentButton.ButtonType.Save;
            ab_SaveButton.ButtonReleased += new EventHandler(ab_SaveButton_Click);
            ButtonContainer.Add(ab_SaveButton);

            // Adding 'Cancel' button
            ab_CancelButton = new MyTransparentButton();
            ab_CancelButton.Size(193, MainForm.m_ButtonPosY, 36, 36);
            ab_CancelButton.ImageUp = m_ImgCancelButtonUp;
            ab_CancelButton.ImageDown = m_ImgCancelButtonDown;
            ab_CancelButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;

            ab_CancelButton.SetType = MyTransparentButton.ButtonType.Cancel;
            ab_CancelButton.ButtonReleased += new EventHandler(ab_CancelButton_Click);
            ButtonContainer.Add(ab_CancelButton);
        }


        // ---------------------------------------------------------------------
        //       Button's events handlers
        // ---------------------------------------------------------------------
        void ab_SaveButton_Click(object sender, EventArgs e)
        {
            // Commits the pick. For example, m_Index 2 stores index 2 and the text of
            // m_CategoriesValue[2], which ParseKey filled from resCategory3, and puts that text on
            // MainPanel.itemSetCategories before switching back.
            MainForm.m_CategoriesIndex = MainForm.formCategories.m_Index;
            MainForm.m_CategoriesParam = MainForm.m_CategoriesValue[MainForm.m_CategoriesIndex];
            MainPanel.itemSetCategories.Param1 = MainForm.m_CategoriesParam;
            MainForm.ShowPanel(PanelName.Main);
        }
        void ab_CancelButton_Click(object sender, EventArgs e)
        {
            // Leaves every MainForm value untouched, so the earlier category stays in effect.
            MainForm.ShowPanel(PanelName.Main);
        }
        // ---------------------------------------------------------------------


        private void SetVGAMode()
        {
            // m_PathSkin ends with the resolution subfolder that ParseKey appends from the screen
            // height. WQVGA and WVGA skins (heights 400 and 800) therefore get a lower, taller
            // list than QVGA and VGA skins.
            if (MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_ROLL_Y = 70;
                c_DIM_ROLL_Y = 210;
            }
            else
            {
                c_POS_ROLL_Y = 65;
                c_DIM_ROLL_Y = 200;
            }

            // Screens wider than 240 pixels get doubled geometry and faster scrolling. For
            // example, a WVGA skin at 480 wide ends with the list at 24, 140, sized 434 by 420,
            // with 70-pixel rows.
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


        /// <summary>
        /// The background is null when bg.categories.jpg is missing, and OnPaint allows for that.
        /// The buffer matches the panel size set in the constructor.
        /// </summary>
        private void CreateBackBuffer()
        {
            // Loading background image
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.categories.jpg");

            m_backBufferBitmap = new Bitmap(Size.Width, Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }


        /// <summary>
        /// Loads the radio and button images from the skin folder beside the program, through the
        /// COM imaging factory. If any load throws, the user sees MainForm.m_MsgErrLoadImg and the
        /// application is told to exit. bError is set only in the catch, so the finally block
        /// reacts to failures alone.
        /// </summary>
        private void LoadImageFile()
        {
            // Create an IImagingFactory making use COM interface
            Type imgFactoryType = Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E"));
            IImagingFactory imgFactory = (IImagingFactory)Activator.CreateInstance(imgFactoryType);

            // Loading bitmaps for button
            string sImagePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // Same folder layout as MyTool.LoadBitmap: the program folder, then Skins, then the
            // skin path including its resolution subfolder.
            sImagePath += "\\Skins\\" + MainForm.m_PathSkin;
            bool bError = false;
            try
            {
                imgFactory.CreateImageFromFile(sImagePath + "\\button.bar.over.png", out m_ImgRadioPressed);
                imgFactory.CreateImageFromFile(sImagePath + "\\icon.categories.png", out m_ImgRadioIcon);
                imgFactory.CreateImageFromFile(sImagePath + "\\radio.selected.png", out m_ImgRadio_ON);
                imgFactory.CreateImageFromFile(sImagePath + "\\radio.unselected.png", out m_ImgRadio_OFF);

                imgFactory.CreateImageFromFile(sImagePath + "\\save.button.png", out m_ImgSaveButtonUp);
                imgFactory.CreateImageFromFile(sImagePath + "\\save.button.over.png", out m_ImgSaveButtonDown);
                imgFactory.CreateImageFromFile(sImagePath + "\\cancel.button.png", out m_ImgCancelButtonUp);
                imgFactory.CreateImageFromFile(sImagePath + "\\cancel.button.over.png", out m_ImgCancelButtonDown);
            }
            catch
            {
                bError = true;
            }
            finally
            {
                if (bError)
                {
                    MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                    System.Windows.Forms.Application.Exit();
                }
            }
        }


        /// <summary>
        /// Builds the category list from the sizes chosen in SetVGAMode, the skin colours and
        /// images, and the six texts in MainForm.m_CategoriesValue, which must already be loaded.
        /// </summary>
        private void CreateRadioButtonList()
        {
            SuspendLayout();

            k_RadioList = new KRadioControl();
            k_RadioList.Location = new Point(c_POS_ROLL_X, c_POS_ROLL_Y);
            k_RadioList.Width = c_DIM_ROLL_X;
            k_RadioList.Height = c_DIM_ROLL_Y;
            k_RadioList.ItemWidth = c_DIM_ROLL_X;
            k_RadioList.ItemHeight = c_ITEM_HEIGHT;
            k_RadioList.MaxVelocity = c_MAX_VELOCITY;
            k_RadioList.StepVelocity = c_STEP_VELOCITY;
            k_RadioList.ScaleToVGA = MainForm.c_SCALE_TOVGA;

            // The colour arrays come from the skin's Settings.txt via MyTool.ParseKey, and only
            // their first three bytes are used.
            k_RadioList.ScrollBarColor = MyTool.ArrayValueToColor(MainForm.resCategoriesScrollbar);
            k_RadioList.TextNormalColor = MyTool.ArrayValueToColor(MainForm.resCategoriesTextNormal);
            k_RadioList.TextSelectedColor = MyTool.ArrayValueToColor(MainForm.resCategoriesTextSelected);
            k_RadioList.SetBackgroundImage = m_backgroundImg;

            // Each pick in the list calls SetRadioField with the chosen index.
            k_RadioList.OnPickField += new PickerEventHandler(SetRadioField);
            Controls.Add(k_RadioList);
            // BeginUpdate and EndUpdate bracket the six AddItem calls as one batch.
            k_RadioList.BeginUpdate();
            // Exactly six items, matching the resCategory1 to resCategory6 slots that ParseKey
            // fills.
            for (int i = 0; i < 6; i++)
                k_RadioList.AddItem(MainForm.m_CategoriesValue[i], m_ImgRadioPressed, m_ImgRadioIcon, m_ImgRadio_ON, m_ImgRadio_OFF);
            k_RadioList.EndUpdate();

            ResumeLayout(false);
        }


        /// <summary>
        /// Left empty because OnPaint covers the whole panel from the back buffer, so no default
        /// background erase is needed before it.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }


        protected override void OnPaint(PaintEventArgs e)
        {
            // Without a background image, the buffer keeps whatever was drawn on it before.
            if (m_backgroundImg != null)
            {
                m_backBuffer.DrawImage(m_backgroundImg,
                   new Rectangle(0, 0, Size.Width, Size.Height),
                   new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height),
                   GraphicsUnit.Pixel);
            }

            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_CategoriesTitle, MainForm.c_SCALE_TOVGA);

            // Rendering all buttons
            foreach (MyTransparentButton aButton in ButtonContainer)
            {
                aButton.Render(m_backBuffer);
            }

            // Only this call touches the screen; everything above is drawn off-screen first.
            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }

        
        /// <summary>
        /// Marks every button under the touch point as pressed and redraws. The touch point is a 1
        /// by 1 rectangle tested against each button's Bounds. The device vibrates only when
        /// MainForm.m_bVibrationON was set from the Vibration setting.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            Rectangle cursor = new Rectangle(e.X, e.Y, 1, 1);

            foreach (MyTransparentButton aButton in ButtonContainer)
            {
                if (aButton.Bounds.IntersectsWith(cursor))
                {
                    if (MainForm.m_bVibrationON)
                    {
                        LED aLED = new LED();
                        aLED.Vibrate(40);
                    }
                    aButton.Pressed = true;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Fires MouseReleased only on a button that is both under the release point and already
        /// pressed. A press that slides off a button and is released elsewhere therefore does
        /// nothing. Every button not under the point has its pressed state cleared.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            Rectangle cursor = new Rectangle(e.X, e.Y, 1, 1);

            foreach (MyTransparentButton aButton in ButtonContainer)
            {
                if (aButton.Bounds.IntersectsWith(cursor))
                {
                    if (aButton.Pressed)
                    {
                        aButton.MouseReleased();
                        aButton.Pressed = false;
                        Invalidate();
                    }
                }
                else
                {
                    aButton.Pressed = false;
                    Invalidate();
                }
            }
        }


        /// <summary>
        /// Called by the list, with sender carrying the picked index as a boxed int; any other type
        /// makes the cast throw.
        /// </summary>
        public void SetRadioField(object sender)
        {
            // Checked current received index
            m_Index = (int)sender;
        }


        /// <summary>
        /// Moves the list's selection to the stored m_Index.
        /// </summary>
        public void UpdateOption()
        {
            k_RadioList.SetIndex(m_Index);
        }
    }
}
