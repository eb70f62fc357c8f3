/*
 * Shows a message over the whole screen on a translucent skin background, with a message box image
 * and a close button that returns to the main panel. Layout constants are QVGA values multiplied
 * by MainForm.c_SCALE_TOVGA while the panel is built, so the scale must be set before
 * construction. Touches are hit-tested by hand against the button bounds, and the button fires
 * only when pressed and released inside it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;

using System.Runtime.InteropServices; // use PlatformAPI
using System.Xml.Serialization;


namespace DaldeTro
{
	/// <summary>
	/// Summary description for DialogSendPanel.
	/// </summary>
	public class DialogSendPanel : System.Windows.Forms.Panel
	{
        private Bitmap m_BackImage;

		private IImage m_MessageBox;
		private IImage m_ImgCloseButton;

		private MyTransparentButton ab_CloseButton;

		public string TextToShow;
		private StringFormat m_stringFormat = new StringFormat();

		private int c_TEXT_POS_X = 20;			// x2
		private int c_TEXT_POS_Y = 100;			// x2
		private int c_TEXT_WIDTH = 200;			// x2
		private int c_TEXT_HEIGHT = 100;		// x2

		private int c_MSGBOX_POS_X = 10;		// x2
		private int c_MSGBOX_POS_Y = 50;		// x2
		private int c_MSGBOX_WIDTH = 220;		// x2
		private int c_MSGBOX_HEIGHT = 198;		// x2


		public DialogSendPanel()
		{
			InitializeComponent();
			m_stringFormat.Alignment = StringAlignment.Center;
			m_stringFormat.LineAlignment = StringAlignment.Near;
		}

		private void InitializeComponent()
		{

			this.SuspendLayout();

			// Init Variables
			c_TEXT_POS_X *= MainForm.c_SCALE_TOVGA;		// x2
			c_TEXT_POS_Y *= MainForm.c_SCALE_TOVGA;		// x2
			c_TEXT_WIDTH *= MainForm.c_SCALE_TOVGA;		// x2
			c_TEXT_HEIGHT *= MainForm.c_SCALE_TOVGA;		// x2

			c_MSGBOX_POS_X *= MainForm.c_SCALE_TOVGA;	// x2
			c_MSGBOX_POS_Y *= MainForm.c_SCALE_TOVGA;	// x2
			c_MSGBOX_WIDTH *= MainForm.c_SCALE_TOVGA;		// x2
			c_MSGBOX_HEIGHT *= MainForm.c_SCALE_TOVGA;	// x2

			this.Size = new Size(Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height);
			this.Location = new Point(0, 0);
			this.Name = "DialogSendForm";

            m_BackImage = MyTool.LoadBitmap(MainForm.m_PathSkin, "bg.alpha.jpg");

			IImagingFactory fac = (IImagingFactory)Activator.CreateInstance(System.Type.GetTypeFromCLSID(new Guid("327ABDA8-072B-11D3-9D7B-0000F81EF32E")));
			string directory =  Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Skins\\" + MainForm.m_PathSkin;
			try
			{
				fac.CreateImageFromFile(directory + @"\message.box.png", out m_MessageBox);
				fac.CreateImageFromFile(directory + @"\cancel.button.rounded.png", out m_ImgCloseButton);
			}
			catch
			{
				MessageBox.Show(MainForm.m_MsgErrLoadImg, MainForm.m_AppName);
				Application.Exit();
			}	

			// Create Close Button
			ab_CloseButton = new MyTransparentButton();
			ab_CloseButton.Size(68, 200, 103, 31);
			ab_CloseButton.ImageUp = m_ImgCloseButton;
			ab_CloseButton.Text1 = MainForm.m_CloseButton;
			ab_CloseButton.ScaleToVGA = MainForm.c_SCALE_TOVGA;
			ab_CloseButton.SetType = MyTransparentButton.ButtonType.Cancel;
			ab_CloseButton.ButtonReleased += new EventHandler(ab_CloseButton_Click);

			this.ResumeLayout(false);

		}

		/// <summary>
		/// Left empty so the panel is not erased before OnPaint, which covers the whole screen with
		/// the blended image.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics gx  = Graphics.FromImage(m_BackImage);
			try
			{
				System.IntPtr hdc, hdcSrc;
				hdc = e.Graphics.GetHdc();
				hdcSrc = gx.GetHdc();

                // Alpha Blending code
                BlendFunction blendFunction = new BlendFunction();
                blendFunction.BlendOp = BLENDOP.AC_SRC_OVER;
                blendFunction.BlendFlags = AC_BLEND.Zero;
                // A constant alpha of 235 out of 255 draws the skin bitmap almost opaque over what
                // is already on screen, stretched to the screen size.
                blendFunction.SourceConstantAlpha = 235;
                blendFunction.AlphaFormat = AC_FORMAT.Zero;

                // Alpha blending
                PlatformAPIs.AlphaBlend(
                  hdc, // HDC hdcDest,
                  0, // int nXDest,
                  0, // int nYDest,
                  Screen.PrimaryScreen.Bounds.Width, // int nWidthDest,
                  Screen.PrimaryScreen.Bounds.Height, // int nHeightDest,
                  hdcSrc, // HDC hdcSrc, 
                  0, // int nXSrc,
                  0, // int nYSrc,
                  m_BackImage.Width, // int nWidthSrc,
                  m_BackImage.Height, // int nHeightSrc, 
                  blendFunction); // BLENDFUNCTION blendFunction);

                // Edges, not a size: at scale 2 the box spans from 20,100 to 460,496.
                Rectangle rcDest = new Rectangle(c_MSGBOX_POS_X, c_MSGBOX_POS_Y,
					c_MSGBOX_POS_X + c_MSGBOX_WIDTH, c_MSGBOX_POS_Y + c_MSGBOX_HEIGHT);
				m_MessageBox.Draw(hdc, ref rcDest, IntPtr.Zero);

				e.Graphics.ReleaseHdc(hdc);
				gx.ReleaseHdc(hdcSrc);
			}
			finally
			{
				if(gx != null)
					gx.Dispose();
			}

			Font big1 = new Font("Tahoma", 11, FontStyle.Bold);
			SolidBrush sb = new SolidBrush(Color.White);
			
			Rectangle rMessage = new Rectangle(
				c_TEXT_POS_X, c_TEXT_POS_Y,
				c_TEXT_WIDTH, c_TEXT_HEIGHT);			
			// TextToShow is set by the caller before the panel is shown; it is centred
			// horizontally and aligned to the top of the text area.
			e.Graphics.DrawString(TextToShow, big1, sb, rMessage, m_stringFormat);
			big1.Dispose();
			sb.Dispose();

			// Draw Close Button
			ab_CloseButton.Render(e.Graphics);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);

			// A 1 by 1 rectangle at the touch point lets IntersectsWith act as a point hit test.
			Rectangle pt = new Rectangle(e.X, e.Y, 1, 1);

			if (ab_CloseButton.Bounds.IntersectsWith(pt))
			{
				if (MainForm.m_bVibrationON)
				{
					LED _led = new LED();
					_led.Vibrate(40);
				}
				ab_CloseButton.Pressed = true;
			}
		}

		/// <summary>
		/// The close action runs only when the press started on the button and ends inside it;
		/// releasing elsewhere just clears the pressed state.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);

			Rectangle pt = new Rectangle(e.X, e.Y, 1, 1);

			if (ab_CloseButton.Bounds.IntersectsWith(pt))
			{
				if (ab_CloseButton.Pressed)
				{
					ab_CloseButton.MouseReleased();
					ab_CloseButton.Pressed = false;
					return;
				}
			}
			else
			{
				ab_CloseButton.Pressed = false;
			}
		}


		private void ab_CloseButton_Click(object sender, EventArgs e)
		{
			MainForm.ShowPanel(PanelName.Main);
		}

		
	}

}
