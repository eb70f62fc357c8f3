/*
 * Shows a full-screen panel with a multi-line box for the appointment note and Save and Cancel
 * buttons. MainForm.ShowPanel fills the box from MainForm.m_NoteParam each time the panel opens.
 * Save stores the text as the note in MainForm and on the main panel's note row; Cancel only
 * returns. Painting and button presses work as on the repeat panel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace DaldeTro
{
    public class NotePanel : Panel
    {
        /// <summary>
        /// Box geometry for a 240-pixel-wide screen, doubled on wider screens.
        /// </summary>
        private int c_POS_NOTE_X = 12;
        private int c_POS_NOTE_Y = 60;
        private int c_DIM_NOTE_X = 217;

        public TextBox tb_Note;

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

        public NotePanel()
        {
            this.Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "NoteForm";
            // SetVGAMode has to run before tb_Note is placed, because it sets and scales the three
            // fields that give the box its location and width; calling it a second time would
            // scale them twice.
            SetVGAMode();
            // CreateBackBuffer sizes the buffer from this.Size, so the panel's size has to be set
            // first.
            CreateBackBuffer();
            // LoadImageFile fills the four IImage fields that the buttons take below. If loading
            // fails, it asks the application to exit, but the constructor still runs on with null
            // images, which MyTransparentButton.Render skips.
            LoadImageFile();

            tb_Note = new TextBox();
            tb_Note.Multiline = true;
            tb_Note.ScrollBars = ScrollBars.Vertical;
            tb_Note.BorderStyle = BorderStyle.None;
            tb_Note.Font = new Font("Tahoma", 10.0f, FontStyle.Regular);
            tb_Note.ForeColor = MyTool.ArrayValueToColor(MainForm.resNoteInputText);
            tb_Note.Location = new Point(c_POS_NOTE_X, c_POS_NOTE_Y);
            // The height is the touch list's height, scaled here instead of in SetVGAMode.
            tb_Note.Size = new Size(c_DIM_NOTE_X, MainForm.m_KineticRadioHeight * MainForm.c_SCALE_TOVGA);
            this.Controls.Add(tb_Note);

            ab_SaveButton = new MyTransparentButton();
            // Button places are in QVGA units, and Bounds scales them when it is read, so setting
            // ScaleToVGA after Size works. With ScaleToVGA 2, Cancel's Bounds becomes x 386, width
            // 72.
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
        /// Wide skins place the box at y 70 and others at y 65, as the repeat list.
        /// </summary>
        private void SetVGAMode()
        {
            if (MainForm.m_PathSkin.EndsWith("WQVGA") || MainForm.m_PathSkin.EndsWith("WVGA"))
            {
                c_POS_NOTE_Y = 70;
            }
            else
            {
                c_POS_NOTE_Y = 65;
            }
            c_POS_NOTE_X *= MainForm.c_SCALE_TOVGA;
            c_POS_NOTE_Y *= MainForm.c_SCALE_TOVGA;
            // Example: with c_SCALE_TOVGA 2 on a wide skin, the box sits at (24, 140) and is 434
            // pixels wide.
            c_DIM_NOTE_X *= MainForm.c_SCALE_TOVGA;
        }

        private void CreateBackBuffer()
        {
            // When this gives null, OnPaint draws no background, and the buffer keeps whatever the
            // previous paint left in it.
            m_backgroundImg = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.note.jpg");
            m_backBufferBitmap = new Bitmap(this.Size.Width, this.Size.Height);
            m_backBuffer = Graphics.FromImage(m_backBufferBitmap);
        }

        private void LoadImageFile()
        {
            IImagingFactory imgFactory = (IImagingFactory)Activator.CreateInstance(Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
            // Skin files are looked up under the Skins folder beside the executable, in the
            // subfolder named by MainForm.m_PathSkin.
            string m_skinPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\Skins\" + MainForm.m_PathSkin;
            try
            {
                // The first failing file ends the try, so that image and every image after it stay
                // null.
                imgFactory.CreateImageFromFile(m_skinPath + @"\save.button.png", out m_ImgSaveButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\save.button.over.png", out m_ImgSaveButtonDown);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.png", out m_ImgCancelButtonUp);
                imgFactory.CreateImageFromFile(m_skinPath + @"\cancel.button.over.png", out m_ImgCancelButtonDown);
            }
            catch
            {
                MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
                Application.Exit();
            }
        }

        /// <summary>
        /// Left empty so the panel is not erased before OnPaint copies the full-panel buffer over
        /// it.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (m_backgroundImg != null)
            {
                // The whole background image is stretched to the panel's size.
                m_backBuffer.DrawImage(m_backgroundImg, new Rectangle(0, 0, this.Size.Width, this.Size.Height),
                            new Rectangle(0, 0, m_backgroundImg.Width, m_backgroundImg.Height), GraphicsUnit.Pixel);
            }

            // Drawing order matters: the title and then the buttons are drawn over the background.
            MyTool.ShowPanelTitle(m_backBuffer, MainForm.m_NoteTitle, MainForm.c_SCALE_TOVGA);

            foreach (MyTransparentButton b in ButtonContainer)
            {
                b.Render(m_backBuffer);
            }
            e.Graphics.DrawImage(m_backBufferBitmap, 0, 0);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            // The touch point is tested as a 1-by-1 rectangle. Save spans x 10 to 46 and Cancel
            // spans 193 to 229 in QVGA units, so a point can press at most one of them.
            Rectangle myPos = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton b in ButtonContainer)
            {
                if (b.Bounds.IntersectsWith(myPos))
                {
                    if (MainForm.m_bVibrationON)
                    {
                        LED l = new LED();
                        // Vibrate sleeps for 40 ms on the UI thread before the press is shown.
                        l.Vibrate(40);
                    }
                    b.Pressed = true;
                    this.Invalidate();
                }
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            Rectangle myPos = new Rectangle(e.X, e.Y, 1, 1);
            foreach (MyTransparentButton b in ButtonContainer)
            {
                if (b.Bounds.IntersectsWith(myPos))
                {
                    // A release fires only if this button was pressed at touch-down and the finger
                    // lifts inside it. Pressed is cleared after the handler has run.
                    if (b.Pressed)
                    {
                        b.MouseReleased();
                        b.Pressed = false;
                        this.Invalidate();
                    }
                }
                else
                {
                    // Clearing the buttons that are not under the finger cancels a press that
                    // slides off its button.
                    b.Pressed = false;
                    this.Invalidate();
                }
            }
        }

        private void ab_SaveButton_Click(object sender, EventArgs e)
        {
            // The note is stored in MainForm and on the main panel's row before the switch, so the
            // main panel shows the new text.
            MainForm.m_NoteParam = tb_Note.Text;
            MainPanel.itemSetNote.Param1 = MainForm.m_NoteParam;
            MainForm.ShowPanel(PanelName.Main);
        }

        private void ab_CancelButton_Click(object sender, EventArgs e)
        {
            // Edits are discarded because ShowPanel refills tb_Note from MainForm.m_NoteParam,
            // which is left unchanged, the next time the panel opens.
            MainForm.ShowPanel(PanelName.Main);
        }
    }
}
