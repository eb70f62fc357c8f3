/*
 * Unit checks of the rules beneath the jobs: MyTool's calendar arithmetic, the setup and
 * language-file loaders, the colour list parser, the picture crop, and the tap and scroll limits
 * of the picker, radio and contact lists. The loader and list tests call Host.Start first, except
 * the skin-path one, which sets the screen height itself; the calendar, colour and crop checks use
 * MyTool alone.
 */
using System;
using System.Drawing;
using System.IO;
using Xunit;

namespace DaldeTro.Tests
{
    /// <summary>The rules that the jobs rest on: calendar arithmetic, the key parser, colours,
    /// picture cropping and the lists' taps and scroll limits.</summary>
    public class RuleTests
    {
        [Fact]
        public void CalendarCountsDaysFrom1901AndFindsWeekdays()
        {
            // Distanza takes day, month and year and counts days from 1 January 1901; 1 March 1902
            // is 365 + 31 + 28 = 424 days on.
            Assert.Equal(0, MyTool.Distanza(1, 1, 1901));
            Assert.Equal(424, MyTool.Distanza(1, 3, 1902));
            Assert.Equal(365 * 3 + 31 + 29, MyTool.Distanza(1, 3, 1904));
            Assert.True(MyTool.Bisestile(2024));
            Assert.False(MyTool.Bisestile(2023));
            // Slot 0 of the day names is Tuesday, the weekday of 1 January 1901.
            for (DateTime d = new DateTime(2027, 2, 20); d < new DateTime(2027, 3, 10); d = d.AddDays(1))
                Assert.Equal(((int)d.DayOfWeek + 5) % 7, MyTool.TrovaGiorno(d.Day, d.Month, d.Year));
        }

        [Fact]
        public void LoadersParseKeysWithQuotesCommentsAndUnknownNames()
        {
            Host.Start();
            string file = Path.Combine(Host.ProgramDir, "Languages", "Rules.txt");
            // Each line checks one parse rule. A # line is skipped. A leading space hides the key,
            // so m_Location keeps the English text. Inner quotes are dropped and trailing spaces
            // trimmed. An unknown key is ignored. res Category3=Work still fills category slot 2.
            // An empty value gives an empty string. A line without = is passed over. A number list
            // fills a colour. Vibration = 0 turns vibration off.
            File.WriteAllLines(file, new[] {
                "# resSubject = \"Commented\"",
                " resLocation = \"Indented\"",
                "resSubject = \"Say \"hi\" now\"  ",
                "unknownKey = 1",
                "res Category3=Work",
                "resOkButton =",
                "no equals sign here",
                "resNoteInputText = 1, 2, 3",
                "Vibration = 0" });
            MainForm.m_FileLanguage = "Rules.txt";
            try
            {
                MyTool.LoadResStrings();
                Assert.Equal("Say hi now", MainForm.m_Subject);
                Assert.Equal("Location", MainForm.m_Location);
                Assert.Equal("Work", MainForm.m_CategoriesValue[2]);
                Assert.Equal("", MainForm.m_OkButton);
                Assert.Equal(new byte[] { 1, 2, 3 }, MainForm.resNoteInputText);
                Assert.False(MainForm.m_bVibrationON);

                // A missing language file changes nothing and throws nothing, so the values from
                // the last load stay.
                MainForm.m_FileLanguage = "Missing.txt";
                MyTool.LoadResStrings();
                Assert.Equal("Say hi now", MainForm.m_Subject);
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Theory]
        [InlineData(400, "Jungle/WQVGA")]
        [InlineData(640, "Jungle/VGA")]
        [InlineData(800, "Jungle/WVGA")]
        [InlineData(500, "Jungle")]
        public void SkinPathTakesTheScreenHeightFolder(int height, string skin)
        {
            // There is no Host.Start here. The skin folder follows the screen height: 400 gives
            // WQVGA, 640 VGA and 800 WVGA, while a height such as 500 leaves the bare skin folder.
            // Loading the setup also turns vibration back on.
            MainForm.m_ScreenHeight = height;
            MyTool.LoadSetupFile();
            Assert.Equal(skin, MainForm.m_PathSkin);
            Assert.True(MainForm.m_bVibrationON);
        }

        [Fact]
        public void ColourListFillsBytesInOrderAndRejectsOverflow()
        {
            byte[] colour = new byte[3];
            // Values fill the bytes in order. 256 does not fit a byte and throws
            // OverflowException, and a fourth value runs past the three-byte array.
            MyTool.StringToArrayColor("255, 128, 0", ref colour);
            Assert.Equal(new byte[] { 255, 128, 0 }, colour);
            Assert.Equal(Color.FromArgb(255, 128, 0), MyTool.ArrayValueToColor(colour));
            Assert.Throws<OverflowException>(() => MyTool.StringToArrayColor("256, 0, 0", ref colour));
            Assert.Throws<IndexOutOfRangeException>(() => MyTool.StringToArrayColor("1, 2, 3, 4", ref colour));
        }

        [Fact]
        public void PictureCropKeepsTheTargetRatio()
        {
            // The crop keeps the target's width-to-height ratio inside the source. For 400x300 and
            // 240:320, the height stays 300 and the width is 300*240/320 = 225, centred at
            // (400-225)/2 = 87. For 300x400 and 320:240, the width stays 300 and the height is
            // 225, taken from the top. An equal ratio keeps the whole picture.
            Assert.Equal(new Rectangle(87, 0, 225, 300), MyTool.AdjustPictureSize(new Bitmap(400, 300), 240, 320));
            Assert.Equal(new Rectangle(0, 0, 300, 225), MyTool.AdjustPictureSize(new Bitmap(300, 400), 320, 240));
            Assert.Equal(new Rectangle(0, 0, 60, 80), MyTool.AdjustPictureSize(new Bitmap(60, 80), 30, 40));
        }

        [Fact]
        public void PickerDraggedPastEitherEndStopsOnFirstOrLastValue()
        {
            Host.Start();
            MainForm.ShowPanel(PanelName.SetDate);
            KListControl days = Host.Get<KListControl>(typeof(SetDatePanel), "k_DaysList");
            // A drag far past the top stops on day 1, and an index past the end stops on day 31.
            Host.Drag(days, 5, 0, 1000);
            Assert.Equal(1, days.ListIndex);
            Assert.Equal(1, Host.Get<int>(MainForm.formSetDate, "m_TempDay"));
            days.SetIndex(40);
            Assert.Equal(31, Host.Get<int>(MainForm.formSetDate, "m_TempDay"));
        }

        [Fact]
        public void PickerListWithoutHandlerShortOrSlowlyReleasedSettlesOnARow()
        {
            Host.Start();
            // Rows 27 high over a 135-high background give five row slots but only two items. A
            // tap at y 100 lands on row 3 and picks nothing. A drag on this short list moves
            // nothing, so a tap at y 5 still hits item 0.
            KListControl picker = new KListControl();
            picker.ItemWidth = 40;
            picker.ItemHeight = 27;
            picker.SetBgImage = new Bitmap(40, 135);
            picker.AddItem("1");
            picker.AddItem("2");
            Host.Tap(picker, 5, 100);
            Assert.Equal(-1, picker.SelectedIndex);
            Host.Drag(picker, 5, 60, 20);
            Host.Paint(picker);
            Host.Tap(picker, 5, 5);
            Assert.Equal(0, picker.SelectedIndex);

            // A long drag whose last move is too short to give a speed still snaps to a row.
            for (int i = 3; i <= 20; i++)
                picker.AddItem(i.ToString());
            Assert.False(Host.Fling(picker, 5, 100, 39, 1).Enabled);
            // After the glide, the offset is a whole number of 27-pixel rows.
            Assert.Equal(0, Host.Get<int>(picker, "m_yOffset") % 27);
        }

        [Fact]
        public void RadioTapBelowLastItemPicksNothingAndShortListDoesNotScroll()
        {
            Host.Start();
            KRadioControl radio = new KRadioControl();
            // Five 35-pixel slots hold two items, so a tap at y 150 lands on empty slot 4.
            radio.Size = new Size(200, 175);
            radio.ItemWidth = 200;
            radio.ItemHeight = 35;
            radio.AddItem("Daily", null, null, null, null);
            radio.AddItem("Weekly", null, null, null, null);
            Host.Tap(radio, 20, 150);
            Assert.Equal(-1, radio.SelectedIndex);
            Host.Drag(radio, 20, 60, 20);
            Host.Tap(radio, 20, 5);
            Assert.Equal(0, radio.SelectedIndex);
        }

        [Fact]
        public void ContactTapBelowLastRowPicksNothingAndShortListDoesNotScroll()
        {
            Host.Start();
            // Without its placeholder picture a contact with no photo is drawn without one.
            string skin = MainForm.m_PathSkin;
            // The path is broken only while items are added, so the placeholder picture is not
            // found then; it is restored before drawing.
            MainForm.m_PathSkin = "Missing";
            KContactControl list = new KContactControl();
            list.Size = new Size(214, 214);
            list.ItemWidth = 214;
            list.ItemHeight = 40;
            string picked = null;
            list.AddItem("Alice", "111", null);
            list.AddItem("Bob", "222", null);
            MainForm.m_PathSkin = skin;
            Host.Paint(list);
            // A tap with no handler attached only selects the row.
            Host.Tap(list, 50, 5);
            list.OnPickContact += delegate(object number) { picked = (string)number; };

            // y 150 falls in slot 3 of the 40-pixel rows, below the two contacts.
            Host.Tap(list, 50, 150);
            Assert.Null(picked);
            Host.Drag(list, 50, 60, 20);
            Host.Tap(list, 50, 5);
            Assert.Equal("111", picked);

            // A fling whose last move gives the lowest speed stops its timer.
            for (int i = 0; i < 8; i++)
                list.AddItem("Carl" + i, "3" + i, null);
            Assert.False(Host.Fling(list, 50, 150, 87, 3).Enabled);
        }
    }
}
