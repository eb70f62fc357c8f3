/*
 * Sets up and drives a run of the program for the tests, with no real input or screen. Start must
 * come first: it disposes the form of any earlier start, points POCKETOUTLOOK_STORE at a new
 * temporary folder, sets MainForm's screen statics, loads the setup, language and skin files,
 * clears the static panel fields, and then builds a 240x320 form holding the main and date panels,
 * with the main one shown. The other helpers reach private fields and protected mouse and paint
 * handlers by reflection, so a tap or drag runs a control's own handlers directly. WaitFor and
 * BoxCloser rely on the message loop, which lets Windows Forms timers tick while a test waits.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace DaldeTro.Tests
{
    /// <summary>
    /// Starts the program behind its trial check: sets what MainForm's constructor sets, then the
    /// tests drive the panels through their own handlers. Each start gets its own store folder.
    /// </summary>
    static class Host
    {
        public const BindingFlags All = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;
        public static readonly string ProgramDir = Path.GetDirectoryName(typeof(MyTool).Assembly.Location);
        public static string Store;
        static Form s_Form;

        public static Form Start()
        {
            if (s_Form != null)
                s_Form.Dispose();
            // Format N gives the Guid as 32 hex digits without dashes, so each start gets a new
            // empty folder whose files Lines reads back.
            Store = Path.Combine(Path.GetTempPath(), "daldetro-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Store);
            Environment.SetEnvironmentVariable("POCKETOUTLOOK_STORE", Store);

            // Set before LoadSetupFile, which picks the skin folder from the screen height;
            // RuleTests shows that a height of 400 gives Jungle/WQVGA.
            MainForm.m_ScreenHeight = Screen.PrimaryScreen.Bounds.Height;
            MainForm.c_SCALE_TOVGA = 1;
            MainForm.m_ButtonPosY = 283;
            MainForm.m_KineticRadioHeight = 200;
            MainForm.m_FileLanguage = "English.txt";
            MyTool.LoadSetupFile();
            MyTool.LoadResStrings();
            MyTool.LoadSkinColors();

            // Otherwise these statics would still hold panels from the previous start, whose form
            // was disposed above, along with its note, its all-day flag and its recipient.
            MainForm.formRepeat = null;
            MainForm.formCategories = null;
            MainForm.formAlarm = null;
            MainForm.formNote = null;
            MainForm.formOptions = null;
            MainForm.formContacts = null;
            MainForm.formDialogSend = null;
            MainForm.formNumber = null;
            MainForm.m_NoteParam = null;
            MainForm.b_AllDayEvent = false;
            ContactsPanel.SendTo = null;

            s_Form = new Form();
            s_Form.ClientSize = new Size(240, 320);
            MainForm.formMain = new MainPanel();
            s_Form.Controls.Add(MainForm.formMain);
            MainForm.SetDefaultParameters();
            MainForm.formSetDate = new SetDatePanel();
            s_Form.Controls.Add(MainForm.formSetDate);
            s_Form.Show();
            MainForm.ShowPanel(PanelName.Main);
            return s_Form;
        }

        public static Control Front
        {
            // Index 0 of a Controls collection is the top of the z-order, so this is the control
            // drawn in front.
            get { return s_Form.Controls[0]; }
        }

        public static T Get<T>(object owner, string name)
        {
            // A Type as owner reads a static field and passes null as the target; any other owner
            // reads an instance field of its own class.
            Type type = owner as Type ?? owner.GetType();
            return (T)type.GetField(name, All).GetValue(owner is Type ? null : owner);
        }

        public static void Mouse(Control c, string handler, int x, int y)
        {
            // The method is looked up on Control, but invoking it still runs the override of c's
            // own class, because reflection calls virtual methods virtually.
            typeof(Control).GetMethod(handler, All).Invoke(c, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
        }

        public static void Tap(Control c, int x, int y)
        {
            Mouse(c, "OnMouseDown", x, y);
            Mouse(c, "OnMouseUp", x, y);
        }

        /// <summary>Presses and releases a drawn button of a panel at its centre.</summary>
        public static void Click(Control panel, string button)
        {
            Rectangle b = Get<MyTransparentButton>(panel, button).Bounds;
            Tap(panel, b.X + b.Width / 2, b.Y + b.Height / 2);
        }

        public static void Drag(Control c, int x, int fromY, int toY)
        {
            Mouse(c, "OnMouseDown", x, fromY);
            Mouse(c, "OnMouseMove", x, toY);
            Mouse(c, "OnMouseUp", x, toY);
        }

        /// <summary>
        /// Drags a list from fromY to toY with a last move of slow pixels, then waits for its
        /// glide timer to stop and returns that timer.
        /// </summary>
        public static Timer Fling(Control c, int x, int fromY, int toY, int slow)
        {
            Mouse(c, "OnMouseDown", x, fromY);
            // The extra move makes the last step before release exactly slow pixels long.
            Mouse(c, "OnMouseMove", x, toY + slow);
            Mouse(c, "OnMouseMove", x, toY);
            Mouse(c, "OnMouseUp", x, toY);
            Timer timer = Get<Timer>(c, "m_timer");
            // WaitFor gives up after 20 seconds, so the timer can come back still enabled; callers
            // assert on that.
            WaitFor(() => !timer.Enabled);
            return timer;
        }

        public static void Paint(Control c)
        {
            using (Bitmap bmp = new Bitmap(c.Width, c.Height))
            using (Graphics g = Graphics.FromImage(bmp))
            {
                // Drawing goes to a throwaway bitmap, so OnPaint runs without a visible window;
                // whatever the control draws into its own buffers stays there for the tests to
                // read.
                typeof(Control).GetMethod("OnPaint", All).Invoke(c, new object[] { new PaintEventArgs(g, c.ClientRectangle) });
            }
        }

        /// <summary>Taps a row of the main menu, scrolling the list first for a row below it.</summary>
        public static void OpenRow(int row)
        {
            Control list = Get<Control>(typeof(MainPanel), "k_MainMenuList");
            int rowHeight = ((KMainMenuControl)list).ItemHeight;
            int offset = 0;
            // Example: with rows 40 high in a list 200 high, row 5 gives an offset of 6*40-200 =
            // 40, a drag from y 199 to 159, and then a tap at 5*40-40+20 = 180.
            if ((row + 1) * rowHeight > list.Height)
            {
                offset = (row + 1) * rowHeight - list.Height;
                Drag(list, 20, list.Height - 1, list.Height - 1 - offset);
            }
            Tap(list, 20, row * rowHeight - offset + rowHeight / 2);
        }

        public static string[] Lines(string file)
        {
            string path = Path.Combine(Store, file);
            return File.Exists(path) ? File.ReadAllLines(path) : new string[0];
        }

        public static void WaitFor(Func<bool> done)
        {
            DateTime end = DateTime.Now.AddSeconds(20);
            // DoEvents lets Windows Forms timers fire on this thread while the loop waits; after
            // 20 seconds the loop returns whether done is true or not.
            while (!done() && DateTime.Now < end)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(20);
            }
        }

        /// <summary>
        /// Closes every message box shortly after it opens and records its text, until disposed.
        /// </summary>
        public sealed class BoxCloser : IDisposable
        {
            public readonly List<string> Texts = new List<string>();
            readonly Timer m_Timer = new Timer();

            public BoxCloser()
            {
                m_Timer.Interval = 100;
                // This Windows Forms timer ticks through the message loop, and a modal message box
                // runs that loop itself, so ticks arrive while a box is blocking the test.
                m_Timer.Tick += delegate
                {
                    // The list is copied first because closing a form changes
                    // Application.OpenForms during the loop.
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
                    {
                        if (f.GetType().Name.Contains("MessageBox"))
                        {
                            // A message box form with a msgbox_text field gives that text;
                            // otherwise its caption is recorded.
                            FieldInfo text = f.GetType().GetField("msgbox_text", All);
                            Texts.Add(text != null ? (string)text.GetValue(f) : f.Text);
                            f.Close();
                        }
                    }
                };
                m_Timer.Start();
            }

            public void Dispose()
            {
                m_Timer.Dispose();
            }
        }
    }
}
