/*
 * Builds a full-screen dial keypad panel: a number text box above a grid of picture keys, drawn
 * over a skin background that is alpha-blended onto the screen. InitializeComponent scales every
 * position and size by MainForm.c_SCALE_TOVGA, loads the skin bitmaps and wires each key's touch
 * events. Each handler first stores its key's index in m_PressedIndex, then PressedOption or
 * ReleaseOption uses that shared index to switch the key's image and pressed flag. Releasing key
 * "5" also switches the app to the contacts panel.
 */
using System;
using System.IO;
using System.Reflection;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Guid = System.Guid;

namespace DaldeTro
{
    /// <summary>
    /// Full-screen panel that owns the keypad keys and the shared key bitmaps, which every key
    /// references rather than copies.
    /// </summary>
    public class NumberPanel : Panel
    {
        /// <summary>
        /// Zero-based key index, 0 to 11, mapping to pb_Option1 to pb_Option12. It must be set
        /// before PressedOption or ReleaseOption is called, because both read it to choose the key.
        /// </summary>
        private int m_PressedIndex;
        private Bitmap m_ImgNormal;
        private Bitmap m_ImgPressed;
        private Bitmap m_BackImage;
        private Bitmap backBuffer;
        /// <summary>
        /// Base size of a key in unscaled units. InitializeComponent multiplies it once, so with a
        /// scale of 2 a key becomes 160 by 100; running that multiplication again would double it
        /// twice.
        /// </summary>
        private int c_BUTTON_WIDTH = 80;
        private int c_BUTTON_HEIGHT = 50;

        private MyPictureButton pb_Option1 = new MyPictureButton();
        private MyPictureButton pb_Option2 = new MyPictureButton();
        private MyPictureButton pb_Option3 = new MyPictureButton();
        private MyPictureButton pb_Option4 = new MyPictureButton();
        private MyPictureButton pb_Option5 = new MyPictureButton();
        private MyPictureButton pb_Option6 = new MyPictureButton();
        private MyPictureButton pb_Option7 = new MyPictureButton();
        private MyPictureButton pb_Option8 = new MyPictureButton();
        private MyPictureButton pb_Option9 = new MyPictureButton();
        private MyPictureButton pb_Option10 = new MyPictureButton();
        private MyPictureButton pb_Option11 = new MyPictureButton();
        private MyPictureButton pb_Option12 = new MyPictureButton();

        /// <summary>
        /// Entry box for the dialled number, placed just above the first key row.
        /// </summary>
        private TextBox tb_Number = new TextBox();

        public NumberPanel()
        {
            InitializeComponent();

            m_PressedIndex = 0;
        }

        /// <summary>
        /// Scales the key sizes first, because every key copies c_BUTTON_WIDTH and c_BUTTON_HEIGHT.
        /// Positions are written in base units and scaled, so key "5" at (80, 170) lands at (160,
        /// 340) when the scale is 2.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();

            c_BUTTON_WIDTH = c_BUTTON_WIDTH * MainForm.c_SCALE_TOVGA;
            c_BUTTON_HEIGHT = c_BUTTON_HEIGHT * MainForm.c_SCALE_TOVGA;

            // ground
            this.Size = new System.Drawing.Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
            this.Location = new Point(0, 0);
            this.Name = "NumberForm";
            m_ImgNormal = MyTool.LoadBitmap(MainForm.m_PathSkin, "button.number.png");
            m_ImgPressed = MyTool.LoadBitmap(MainForm.m_PathSkin, "button.number.over.png");
            m_BackImage = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.alpha.jpg");

            backBuffer = new Bitmap(
                        this.ClientSize.Width,
                        this.ClientSize.Height,
                        PixelFormat.Format32bppRgb);

            // Create the imaging factory
            Type imagingFactoryType = Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E"));
            IImagingFactory m_ImagingFactory = (IImagingFactory)Activator.CreateInstance(imagingFactoryType);

            string strBaseDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
            string resDir = strBaseDir + "\\Skins\\" + MainForm.m_PathSkin;

            this.tb_Number.Location = new System.Drawing.Point(10 * MainForm.c_SCALE_TOVGA, 90 * MainForm.c_SCALE_TOVGA);
            this.tb_Number.Width = 180 * MainForm.c_SCALE_TOVGA;
            this.tb_Number.Height = 30 * MainForm.c_SCALE_TOVGA;
            this.tb_Number.Font = new Font("Tahoma", 14.0F, FontStyle.Bold);
            this.Controls.Add(this.tb_Number);

            // first line
            this.pb_Option1.Location = new System.Drawing.Point(0 * MainForm.c_SCALE_TOVGA, 120 * MainForm.c_SCALE_TOVGA);
            this.pb_Option1.Image = this.m_ImgNormal;
            this.pb_Option1.Width = this.c_BUTTON_WIDTH;
            this.pb_Option1.Height = this.c_BUTTON_HEIGHT;
            this.pb_Option1.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            this.pb_Option1.CenterText = true;
            this.pb_Option1.m_Text = "1";
            this.Controls.Add(this.pb_Option1);

            this.pb_Option2.Location = new System.Drawing.Point(80 * MainForm.c_SCALE_TOVGA, 120 * MainForm.c_SCALE_TOVGA);
            this.pb_Option2.Image = this.m_ImgNormal;
            this.pb_Option2.Width = this.c_BUTTON_WIDTH;
            this.pb_Option2.Height = this.c_BUTTON_HEIGHT;
            this.pb_Option2.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            this.pb_Option2.CenterText = true;
            this.pb_Option2.m_Text = "2";
            this.Controls.Add(this.pb_Option2);

            this.pb_Option3.Location = new System.Drawing.Point(160 * MainForm.c_SCALE_TOVGA, 120 * MainForm.c_SCALE_TOVGA);
            this.pb_Option3.Image = this.m_ImgNormal;
            this.pb_Option3.Width = this.c_BUTTON_WIDTH;
            this.pb_Option3.Height = this.c_BUTTON_HEIGHT;
            this.pb_Option3.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            this.pb_Option3.CenterText = true;
            this.pb_Option3.m_Text = "3";
            this.Controls.Add(this.pb_Option3);

            // second line
            this.pb_Option4.Location = new System.Drawing.Point(0 * MainForm.c_SCALE_TOVGA, 170 * MainForm.c_SCALE_TOVGA);
            this.pb_Option4.Image = this.m_ImgNormal;
            this.pb_Option4.Width = this.c_BUTTON_WIDTH;
            this.pb_Option4.Height = this.c_BUTTON_HEIGHT;
            this.pb_Option4.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            this.pb_Option4.CenterText = true;
            this.pb_Option4.m_Text = "4";
            this.Controls.Add(this.pb_Option4);

            this.pb_Option5.Location = new System.Drawing.Point(80 * MainForm.c_SCALE_TOVGA, 170 * MainForm.c_SCALE_TOVGA);
            this.pb_Option5.Image = this.m_ImgNormal;
            this.pb_Option5.Width = this.c_BUTTON_WIDTH;
            this.pb_Option5.Height = this.c_BUTTON_HEIGHT;
            this.pb_Option5.m_ScaleTOVGA = MainForm.c_SCALE_TOVGA;
            this.pb_Option5.CenterText = true;
            this.pb_Option5.m_Text = "5";
            this.Controls.Add(this.pb_Option5);

            this.pb_Option1.MouseDown += new MouseEventHandler(pb_Option1_MouseDown);
            this.pb_Option1.MouseUp += new MouseEventHandler(pb_Option1_MouseUp);

            this.pb_Option2.MouseDown += new MouseEventHandler(pb_Option2_MouseDown);
            this.pb_Option2.MouseUp += new MouseEventHandler(pb_Option2_MouseUp);

            this.pb_Option3.MouseDown += new MouseEventHandler(pb_Option3_MouseDown);
            this.pb_Option3.MouseUp += new MouseEventHandler(pb_Option3_MouseUp);

            this.pb_Option4.MouseDown += new MouseEventHandler(pb_Option4_MouseDown);
            this.pb_Option4.MouseUp += new MouseEventHandler(pb_Option4_MouseUp);

            this.pb_Option5.MouseDown += new MouseEventHandler(pb_Option5_MouseDown);
            this.pb_Option5.MouseUp += new MouseEventHandler(pb_Option5_MouseUp);

            this.ResumeLayout(false);
        }

        /// <summary>
        /// Left empty so the default background erase never paints under OnPaint's alpha-blended
        /// image, which avoids a visible flash.
        /// </summary>
        protected override void OnPaintBackground(PaintEventArgs e)
        {
        }

        /// <summary>
        /// Paints the background by alpha-blending m_BackImage onto the panel. The blend stretches
        /// the bitmap's full size to the full screen size, so a smaller skin image is scaled up.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {

            // A new Graphics is taken on the skin bitmap for each paint; the using block disposes
            // it when painting ends.
            using (Graphics backBufferGraphics = Graphics.FromImage(m_BackImage))
            {
                // Raw device contexts are needed because AlphaBlend works on HDCs. Both must be
                // released before the Graphics objects are used again or disposed.
                IntPtr hdc_dest = e.Graphics.GetHdc();
                IntPtr hdc_src = backBufferGraphics.GetHdc();

                BlendFunction bf = new BlendFunction();
                bf.BlendOp = BLENDOP.AC_SRC_OVER;
                bf.BlendFlags = AC_BLEND.Zero;
                // Constant opacity of 180 out of 255, so the background is drawn about 70 percent
                // opaque over what is already on screen. AlphaFormat 0 ignores any per-pixel alpha
                // in the bitmap.
                bf.SourceConstantAlpha = 180;
                bf.AlphaFormat = AC_FORMAT.Zero;
                PlatformAPIs.AlphaBlend(hdc_dest, 0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height, hdc_src, 0, 0, m_BackImage.Width, m_BackImage.Height, bf);

                e.Graphics.ReleaseHdc(hdc_dest);
                backBufferGraphics.ReleaseHdc(hdc_src);
            }
        }

        /// <summary>
        /// Each key's MouseDown and MouseUp pair sets the same index before the shared call. This
        /// lets the release restore the right key even if another key changed m_PressedIndex in
        /// between.
        /// </summary>
        private void pb_Option1_MouseDown(object sender, EventArgs e)
        {
            m_PressedIndex = 0;
            PressedOption();
        }
        private void pb_Option1_MouseUp(object sender, EventArgs e)
        {
            m_PressedIndex = 0;
            ReleaseOption();
        }
        private void pb_Option2_MouseDown(object sender, EventArgs e)
        {
            m_PressedIndex = 1;
            PressedOption();
        }
        private void pb_Option2_MouseUp(object sender, EventArgs e)
        {
            m_PressedIndex = 1;
            ReleaseOption();
        }

        private void pb_Option3_MouseDown(object sender, EventArgs e)
        {
            m_PressedIndex = 2;
            PressedOption();
        }
        private void pb_Option3_MouseUp(object sender, EventArgs e)
        {
            m_PressedIndex = 2;
            ReleaseOption();
        }

        private void pb_Option4_MouseDown(object sender, EventArgs e)
        {
            m_PressedIndex = 3;
            PressedOption();
        }
        private void pb_Option4_MouseUp(object sender, EventArgs e)
        {
            m_PressedIndex = 3;
            ReleaseOption();
        }

        private void pb_Option5_MouseDown(object sender, EventArgs e)
        {
            m_PressedIndex = 4;
            PressedOption();
        }
        /// <summary>
        /// Key "5" restores its normal image first, then asks MainForm to show the contacts panel.
        /// </summary>
        private void pb_Option5_MouseUp(object sender, EventArgs e)
        {
            m_PressedIndex = 4;
            ReleaseOption();
            MainForm.ShowPanel(PanelName.Contacts);
        }

        /// <summary>
        /// Clears the pressed flag and restores the normal image for the key at m_PressedIndex. An
        /// index outside 0 to 11 changes nothing.
        /// </summary>
        public void ReleaseOption()
        {
            switch (m_PressedIndex)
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
            case 3:
                pb_Option4.b_Pressed = false;
                pb_Option4.Image = m_ImgNormal;
                break;
            case 4:
                pb_Option5.b_Pressed = false;
                pb_Option5.Image = m_ImgNormal;
                break;
            case 5:
                pb_Option6.b_Pressed = false;
                pb_Option6.Image = m_ImgNormal;
                break;
            case 6:
                pb_Option7.b_Pressed = false;
                pb_Option7.Image = m_ImgNormal;
                break;
            case 7:
                pb_Option8.b_Pressed = false;
                pb_Option8.Image = m_ImgNormal;
                break;
            case 8:
                pb_Option9.b_Pressed = false;
                pb_Option9.Image = m_ImgNormal;
                break;
            case 9:
                pb_Option10.b_Pressed = false;
                pb_Option10.Image = m_ImgNormal;
                break;
            case 10:
                pb_Option11.b_Pressed = false;
                pb_Option11.Image = m_ImgNormal;
                break;
            case 11:
                pb_Option12.b_Pressed = false;
                pb_Option12.Image = m_ImgNormal;
                break;
            }
        }

        /// <summary>
        /// Mirror of ReleaseOption: marks the key at m_PressedIndex as pressed and gives it the
        /// pressed image; an out-of-range index is ignored.
        /// </summary>
        private void PressedOption()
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
            case 3:
                pb_Option4.b_Pressed = true;
                pb_Option4.Image = m_ImgPressed;
                break;
            case 4:
                pb_Option5.b_Pressed = true;
                pb_Option5.Image = m_ImgPressed;
                break;
            case 5:
                pb_Option6.b_Pressed = true;
                pb_Option6.Image = m_ImgPressed;
                break;
            case 6:
                pb_Option7.b_Pressed = true;
                pb_Option7.Image = m_ImgPressed;
                break;
            case 7:
                pb_Option8.b_Pressed = true;
                pb_Option8.Image = m_ImgPressed;
                break;
            case 8:
                pb_Option9.b_Pressed = true;
                pb_Option9.Image = m_ImgPressed;
                break;
            case 9:
                pb_Option10.b_Pressed = true;
                pb_Option10.Image = m_ImgPressed;
                break;
            case 10:
                pb_Option11.b_Pressed = true;
                pb_Option11.Image = m_ImgPressed;
                break;
            case 11:
                pb_Option12.b_Pressed = true;
                pb_Option12.Image = m_ImgPressed;
                break;
            }
        }
    }
}
