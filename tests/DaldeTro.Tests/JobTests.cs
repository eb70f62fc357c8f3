/*
 * End-to-end tests of DaldeTro's jobs: setting the date and time, picking a repeat, category and
 * alarm, writing a note, saving the appointment, sending a proposal by SMS, the options menu, the
 * keypad and the licence check. Every test except the licence one calls Host.Start first, which
 * resets MainForm's statics and gives a fresh store folder. The tests then act only through taps
 * and drawn-button clicks. They assert on MainForm's statics, the texts of the main panel's rows,
 * which panel is in front, and the lines the store files gain. They depend on English.txt and the
 * Jungle skin in the program folder; two of them change files there and restore or delete those
 * files afterwards.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Xunit;

namespace DaldeTro.Tests
{
    /// <summary>One test a job of DaldeTro, each started behind the trial check.</summary>
    public class JobTests
    {
        /// <summary>
        /// Gives the invariant three-letter weekday name; 17 March 2027 gives Wed, the same day the
        /// saved appointment below shows as its weekly repeat day.
        /// </summary>
        static string Weekday(int y, int m, int d)
        {
            return new DateTime(y, m, d).ToString("ddd", CultureInfo.InvariantCulture);
        }

        [Fact]
        public void StartLoadsFilesAndShowsTodayWithDefaults()
        {
            Host.Start();
            DateTime now = DateTime.Now;

            Assert.Equal("Jungle/QVGA", MainForm.m_PathSkin);
            Assert.Equal("Subject", MainPanel.tb_Subject.Text);
            Assert.Equal(new byte[] { 20, 20, 20 }, MainForm.resMainTextButtons);
            // The date text is the weekday, the day without a leading zero, the invariant month
            // abbreviation, a comma and the year, as in Wed 17 Mar, 2027.
            Assert.Equal(Weekday(now.Year, now.Month, now.Day) + " " + now.Day + " " + now.ToString("MMM", CultureInfo.InvariantCulture) + ", " + now.Year,
                MainPanel.itemSetDateTime.Param1);
            Assert.Equal("Does not repeat", MainPanel.itemSetRepeat.Param1);
            Assert.Equal("None", MainPanel.itemSetCategories.Param1);
            Assert.Equal("None", MainPanel.itemSetAlarm.Param1);
            Assert.Same(MainForm.formMain, Host.Front);
        }

        [Fact]
        public void MainMenuRowOpensItsPanel()
        {
            Host.Start();
            // Rows 0 to 4 are date, repeat, categories, alarm and note; for any row below the
            // list's visible height, OpenRow scrolls first.
            Host.OpenRow(0);
            Assert.Same(MainForm.formSetDate, Host.Front);
            Host.OpenRow(1);
            Assert.IsType<RepeatPanel>(Host.Front);
            Host.OpenRow(2);
            Assert.IsType<CategoriesPanel>(Host.Front);
            Host.OpenRow(3);
            Assert.IsType<AlarmPanel>(Host.Front);
            Host.OpenRow(4);
            Assert.IsType<NotePanel>(Host.Front);
            Assert.Equal(5, MainForm.m_PanelNumber);
        }

        /// <summary>
        /// Picker indexes are zero-based steps from each list's first value. In the test below, day
        /// 14 is the 15th, month 2 is March, hour 9 is 9, minute 9 is 45 in five-minute steps, and
        /// duration 3 is 1:30 in half-hour steps.
        /// </summary>
        static void Pick(string list, int index)
        {
            KListControl picker = Host.Get<KListControl>(typeof(SetDatePanel), list);
            picker.SetIndex(index);
            Host.Tap(picker, 5, 5);
        }

        [Fact]
        public void DateAndTimePanelBuildsTextsAndSavesOrCancels()
        {
            Host.Start();
            SetDatePanel panel = MainForm.formSetDate;
            MainForm.ShowPanel(PanelName.SetDate);
            // The panel takes a picked March as the next March to come, so from April on the
            // expected year is the following one.
            int year = 3 < DateTime.Now.Month ? DateTime.Now.Year + 1 : DateTime.Now.Year;

            Pick("k_DaysList", 14);
            Pick("k_MonthList", 2);
            Pick("k_HourList", 9);
            Pick("k_MinList", 9);
            Pick("k_DurationList", 3);
            Assert.Equal(Weekday(year, 3, 15) + " 15 Mar, " + year, MainForm.m_DateParam);
            // 9:45 plus the 1:30 duration ends at 11:15.
            Assert.Equal("9:45 - 11:15", MainForm.m_TimeParam);

            Pick("k_MonthList", 3);
            // Month 3 is April and day 30 is the 31st, a day April lacks, so the date text turns
            // invalid and the time text is emptied.
            Pick("k_DaysList", 30);
            Assert.Equal("Invalid date", MainForm.m_DateParam);
            Assert.Equal("", MainForm.m_TimeParam);
            // Save keeps the panel open and publishes nothing while the date is impossible.
            Host.Click(panel, "ab_SaveButton");
            Assert.Same(panel, Host.Front);
            Assert.NotEqual("Invalid date", MainPanel.itemSetDateTime.Param1);

            Pick("k_MonthList", 1);
            Pick("k_DaysList", 28);
            // This is the next year divisible by four, counting from year itself: 2026 + (4 - 2) %
            // 4 = 2028, and 2028 gives 2028. The plain %4 rule holds for every year up to 2099.
            int leap = year + (4 - year % 4) % 4;
            while (Host.Get<int>(panel, "m_TempYear") != leap)
                Host.Click(panel, Host.Get<int>(panel, "m_TempYear") < leap ? "ab_IncYearButton" : "ab_DecYearButton");
            Assert.Equal(Weekday(leap, 2, 29) + " 29 Feb, " + leap, MainForm.m_DateParam);
            // The year after a leap year is never one, so 29 Feb turns invalid; the step back
            // restores it.
            Host.Click(panel, "ab_IncYearButton");
            Assert.Equal("Invalid date", MainForm.m_DateParam);
            Host.Click(panel, "ab_DecYearButton");

            // All day shows on the main row at once, before any save, and disables k_DaysList;
            // toggling it back brings the time text back.
            Host.Click(panel, "ab_AllDayButton");
            Assert.True(MainForm.b_AllDayEvent);
            Assert.Equal("All day", MainPanel.itemSetDateTime.Param2);
            Assert.False(Host.Get<KListControl>(typeof(SetDatePanel), "k_DaysList").Enabled);
            Host.Click(panel, "ab_AllDayButton");
            Assert.False(MainForm.b_AllDayEvent);
            Assert.Equal("9:45 - 11:15", MainForm.m_TimeParam);

            Host.Click(panel, "ab_SaveButton");
            Assert.Same(MainForm.formMain, Host.Front);
            // Save splits the stored duration into hours and minutes, so 1:30 gives 1 and 30.
            Assert.Equal(new[] { 29, 2, leap, 9, 45, 1, 30 }, new[] { MainForm.m_Day, MainForm.m_Month, MainForm.m_Year,
                MainForm.m_Hour, MainForm.m_Minute, MainForm.m_DurationHours, MainForm.m_DurationMinutes });
            Assert.Equal(MainForm.m_DateParam, MainPanel.itemSetDateTime.Param1);

            MainForm.ShowPanel(PanelName.SetDate);
            // These changes reach only the panel's working values, and Cancel must throw all of
            // them away.
            Pick("k_DaysList", 0);
            Pick("k_DurationList", 0);
            Host.Click(panel, "ab_AllDayButton");
            Host.Click(panel, "ab_CancelButton");
            Assert.Equal(29, MainForm.m_Day);
            // Cancel also takes back all-day and the texts, and the duration picker reopens on
            // the stored duration.
            Assert.False(MainForm.b_AllDayEvent);
            Assert.Equal(Weekday(leap, 2, 29) + " 29 Feb, " + leap, MainForm.m_DateParam);
            Assert.Equal("9:45 - 11:15", MainPanel.itemSetDateTime.Param2);
            MainForm.ShowPanel(PanelName.SetDate);
            Assert.Equal("9:45 - 11:15", MainForm.m_TimeParam);
        }

        [Theory]
        [InlineData(1, "Weekly")]
        [InlineData(2, "Personal")]
        [InlineData(3, "1 hour")]
        public void ListPanelPickIsSavedOnMainRow(int row, string text)
        {
            Host.Start();
            // A red selected radio image shows which rows draw it.
            string radio = Path.Combine(Host.ProgramDir, "Skins", "Jungle", "QVGA", "radio.selected.png");
            byte[] blank = File.ReadAllBytes(radio);
            using (Bitmap red = new Bitmap(12, 12))
            {
                using (Graphics g = Graphics.FromImage(red))
                    g.Clear(Color.Red);
                red.Save(radio, System.Drawing.Imaging.ImageFormat.Png);
            }
            try
            {
                Host.OpenRow(row);
            }
            finally
            {
                File.WriteAllBytes(radio, blank);
            }
            Control panel = Host.Front;
            KRadioControl list = Host.Get<KRadioControl>(panel.GetType(), "k_RadioList");
            // This is the position of the expected text in that row's value list, such as Weekly
            // in m_RepeatValue; rows 1, 2 and 3 map to repeat, categories and alarm.
            int index = Array.IndexOf(new[] { MainForm.m_RepeatValue, MainForm.m_CategoriesValue, MainForm.m_AlarmValue }[row - 1], text);
            Host.Tap(list, 20, index * list.ItemHeight + 5);
            Host.Paint(list);
            Bitmap frame = Host.Get<Bitmap>(list, "m_backBufferBitmap");
            // The radio picture sits 25 pixels in from the row's right edge. Sampling 6 pixels
            // into it at mid-row hits the red square only on the tapped row; the top row must not
            // show it, so none of these cases may pick it.
            int radioX = list.ItemWidth - 25 + 6, radioY = list.ItemHeight / 2;
            Assert.Equal(Color.Red.ToArgb(), frame.GetPixel(radioX, index * list.ItemHeight + radioY).ToArgb());
            Assert.NotEqual(Color.Red.ToArgb(), frame.GetPixel(radioX, radioY).ToArgb());
            Host.Click(panel, "ab_CancelButton");
            // Cancel leaves the stored index at its starting value, 0.
            Assert.Equal(0, new[] { MainForm.m_RepeatIndex, MainForm.m_CategoriesIndex, MainForm.m_AlarmIndex }[row - 1]);

            Host.OpenRow(row);
            // The panel and list fetched at the first opening are reused here, so opening the row
            // again must give the same objects.
            Host.Tap(list, 20, index * list.ItemHeight + 5);
            Host.Click(panel, "ab_SaveButton");
            Assert.Same(MainForm.formMain, Host.Front);
            Assert.Equal(index, new[] { MainForm.m_RepeatIndex, MainForm.m_CategoriesIndex, MainForm.m_AlarmIndex }[row - 1]);
            Assert.Equal(text, new[] { MainForm.m_RepeatParam, MainForm.m_CategoriesParam, MainForm.m_AlarmParam }[row - 1]);
            Assert.Equal(text, new[] { MainPanel.itemSetRepeat, MainPanel.itemSetCategories, MainPanel.itemSetAlarm }[row - 1].Param1);
        }

        [Fact]
        public void NoteSaveStoresTheNote()
        {
            Host.Start();
            Host.OpenRow(4);
            MainForm.formNote.tb_Note.Text = "Bring the X-rays";
            Host.Click(MainForm.formNote, "ab_SaveButton");
            Assert.Equal("Bring the X-rays", MainForm.m_NoteParam);
            Assert.Equal("Bring the X-rays", MainPanel.itemSetNote.Param1);
            Assert.Same(MainForm.formMain, Host.Front);
        }

        [Fact]
        public void SaveAppointmentWritesOnceAndRefusesMissingSubject()
        {
            Host.Start();
            using (Host.BoxCloser boxes = new Host.BoxCloser())
            {
                // An empty subject and the untouched default text both count as missing. Each save
                // raises m_MsgErrSubject in a box, which BoxCloser closes and records.
                MainPanel.tb_Subject.Text = "";
                Host.Click(MainForm.formMain, "ab_SaveButton");
                MainPanel.tb_Subject.Text = MainForm.m_Subject;
                Host.Click(MainForm.formMain, "ab_SaveButton");
                Assert.Equal(new[] { MainForm.m_MsgErrSubject, MainForm.m_MsgErrSubject }, boxes.Texts);
            }
            Assert.Empty(Host.Lines("appointments.txt"));

            MainForm.m_Year = 2027; MainForm.m_Month = 3; MainForm.m_Day = 17; MainForm.m_Hour = 9; MainForm.m_Minute = 30;
            MainForm.m_DurationHours = 1; MainForm.m_DurationMinutes = 30;
            // Repeat index 2 is weekly, category 2 is Work, and alarm index 6 is 120 minutes. A
            // weekly repeat takes the start's weekday, Wednesday, with no end date and no day or
            // month.
            MainForm.m_RepeatIndex = 2; MainForm.m_CategoriesParam = MainForm.m_CategoriesValue[2]; MainForm.m_AlarmIndex = 6;
            MainForm.m_NoteParam = "Bring the X-rays";
            MainPanel.tb_Subject.Text = "Dentist";
            MainPanel.tb_Location.Text = "Clinic";
            Host.Click(MainForm.formMain, "ab_SaveButton");

            Assert.Equal(new[] { "Subject=Dentist|Location=Clinic|Start=2027-03-17 09:30|Duration=90|Body=Bring the X-rays|Categories=Work|ReminderSet=True|ReminderMinutes=120|AllDay=False|Recurrence=Weekly|DaysOfWeek=Wednesday|DayOfMonth=0|MonthOfYear=0|NoEndDate=True" },
                Host.Lines("appointments.txt"));
            Assert.Same(MainForm.formDialogSend, Host.Front);
            Assert.Equal(MainForm.m_MsgDateSaved, MainForm.formDialogSend.TextToShow);
            // A successful save clears the subject box.
            Assert.Equal("", MainPanel.tb_Subject.Text);

            MainPanel.tb_Subject.Text = "Dentist";
            // Saving again after typing the subject anew writes no second line and shows
            // m_MsgDateAlreadySaved instead.
            Host.Click(MainForm.formMain, "ab_SaveButton");
            Assert.Single(Host.Lines("appointments.txt"));
            Assert.Equal(MainForm.m_MsgDateAlreadySaved, MainForm.formDialogSend.TextToShow);
            Host.Paint(MainForm.formDialogSend);
            Host.Click(MainForm.formDialogSend, "ab_CloseButton");
            Assert.Same(MainForm.formMain, Host.Front);
        }

        /// <summary>
        /// Taps an option control of the options panel near its top-left corner.
        /// </summary>
        static void Option(string button)
        {
            Control option = Host.Get<Control>(MainForm.formOptions, button);
            Host.Tap(option, 5, 5);
        }

        [Fact]
        public void OptionsMenuSendHideSettingsAndClose()
        {
            Host.Start();
            Host.Click(MainForm.formMain, "ab_MenuButton");
            Assert.Same(MainForm.formOptions, Host.Front);
            using (Host.BoxCloser boxes = new Host.BoxCloser())
            {
                // Send with the default subject fails the subject check before the contacts panel
                // is ever created.
                Option("pb_Option1");
                Assert.Equal(new[] { MainForm.m_MsgErrSubject }, boxes.Texts);
            }
            Assert.Same(MainForm.formMain, Host.Front);
            Assert.Null(MainForm.formContacts);

            MainForm.ShowPanel(PanelName.Options);
            Option("pb_Option5");
            Assert.Same(MainForm.formMain, Host.Front);

            MainForm.ShowPanel(PanelName.Options);
            MainForm.m_MainTitle = "changed";
            // Option 2 restores the title to New Appointment, but the change may land after the
            // tap returns, so the test waits for it.
            Option("pb_Option2");
            Assert.Same(MainForm.formMain, Host.Front);
            Host.WaitFor(() => MainForm.m_MainTitle != "changed");
            Assert.Equal("New Appointment", MainForm.m_MainTitle);

            MainForm.ShowPanel(PanelName.Options);
            // Like Option 5, Option 6 leads back to the main panel.
            Option("pb_Option6");
            Assert.Same(MainForm.formMain, Host.Front);
        }

        static KContactControl OpenContacts()
        {
            MainForm.ShowPanel(PanelName.Options);
            Option("pb_Option1");
            Assert.Same(MainForm.formContacts, Host.Front);
            // Contacts may finish loading after the tap, so the test waits for the panel's flag
            // before drawing.
            Host.WaitFor(() => Host.Get<bool>(MainForm.formContacts, "m_bContactLoaded"));
            Host.Paint(MainForm.formContacts);
            KContactControl list = Host.Get<KContactControl>(typeof(ContactsPanel), "k_ContactList");
            // The list's window must sit inside the panel's on the screen, not parked outside it.
            Assert.Equal(MainForm.formContacts.PointToScreen(list.Location), list.PointToScreen(Point.Empty));
            Host.Paint(list);
            return list;
        }

        [Fact]
        public void ContactsListsMobileNumbersAndSendsProposal()
        {
            Host.Start();
            File.WriteAllLines(Path.Combine(Host.Store, "contacts.txt"), new[] {
                "Alice|111", "Bob|", "Carl|333", "Dora|444", "Eve|555", "Frank|666", "Gina|777", "Hugo|888", "Ivan|999", "Zoe|100" });
            MainPanel.tb_Subject.Text = "Dentist";
            MainPanel.tb_Location.Text = "Clinic";
            MainForm.m_Year = 2027; MainForm.m_Month = 3; MainForm.m_Day = 17; MainForm.m_Hour = 9; MainForm.m_Minute = 30;
            MainForm.m_DurationHours = 1; MainForm.m_DurationMinutes = 0;
            Host.Click(MainForm.formMain, "ab_MenuButton");
            KContactControl list = OpenContacts();
            // The file has ten lines, but Bob has no number, so nine contacts are listed.
            Assert.Equal(9, list.Count);

            using (Host.BoxCloser boxes = new Host.BoxCloser())
            {
                // Save with nothing picked shows m_ContactTitle and sends nothing.
                Host.Click(MainForm.formContacts, "ab_SaveButton");
                Assert.Equal(new[] { MainForm.m_ContactTitle }, boxes.Texts);
            }
            Assert.Empty(Host.Lines("outbox.txt"));

            // 'D' on the letter bar puts Dora on the top row, which a tap then picks.
            Host.Tap(list, list.Width - 5, 29);
            Host.Tap(list, 50, 5);
            Assert.Equal("444", ContactsPanel.SendTo);

            Host.Click(MainForm.formContacts, "ab_SaveButton");
            // The SMS body is I: followed by subject, location, the start as yyyyMMddHHmm and the
            // duration in minutes, joined by bars; a duration of 1:00 gives 60.
            Assert.Equal(new[] { "444|I:Dentist|Clinic|202703170930|60" }, Host.Lines("outbox.txt"));
            Assert.Same(MainForm.formDialogSend, Host.Front);
            Assert.Equal(MainForm.m_MsgSmsSent, MainForm.formDialogSend.TextToShow);
        }

        [Fact]
        public void InterceptionRegistersHelperForProposals()
        {
            Host.Start();
            // GetUninitializedObject gives a MainForm whose constructor never ran, so only the
            // registration method runs; calling it twice must still leave a single launcher line.
            MainForm form = (MainForm)FormatterServices.GetUninitializedObject(typeof(MainForm));
            typeof(MainForm).GetMethod("Register_SMSApplication", Host.All).Invoke(form, null);
            typeof(MainForm).GetMethod("Register_SMSApplication", Host.All).Invoke(form, null);
            Assert.Equal(new[] { "VeltetraSmsProc|" + Host.ProgramDir + "\\VeltetraSmsProc.exe|Body|StartsWith|I:" },
                Host.Lines("launchers.txt"));
        }

        [Fact]
        public void NumberKeypadShowsAndKeyFiveOpensContacts()
        {
            Host.Start();
            // The keypad and contacts panels are added by hand to the main panel's form, so
            // ShowPanel finds them there.
            MainForm.formNumber = new NumberPanel();
            MainForm.formMain.Parent.Controls.Add(MainForm.formNumber);
            MainForm.formContacts = new ContactsPanel();
            MainForm.formMain.Parent.Controls.Add(MainForm.formContacts);
            MainForm.ShowPanel(PanelName.NumberSIP);
            Assert.Same(MainForm.formNumber, Host.Front);
            // Key 5 of the keypad opens the contacts panel.
            Host.Tap(Host.Get<Control>(MainForm.formNumber, "pb_Option5"), 5, 5);
            Assert.Same(MainForm.formContacts, Host.Front);
        }

        [Fact]
        public void LicenceCheckFailsWithoutFileAndWithWrongCode()
        {
            string file = Path.Combine(Host.ProgramDir, "License.txt");
            // This test runs without Host.Start; the licence file in the program folder is removed
            // both before and after.
            File.Delete(file);
            Assert.False(MyTool.CheckKey());
            // A file holding a code that does not match must also fail.
            File.WriteAllText(file, "12345\n");
            try
            {
                Assert.False(MyTool.CheckKey());
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
