/*
 * Static helpers shared by the panels. Text-file loaders route every line through one key=value
 * parser into MainForm's static strings, flags and colour byte arrays; alongside them sit drawing
 * helpers, a licence check and calendar arithmetic. LoadSetupFile must run first, because
 * LoadResStrings and LoadSkinColors build their paths from m_FileLanguage and m_PathSkin, which
 * ParseKey sets. PathSkin also needs MainForm.m_ScreenHeight to be set already. Since all three
 * loaders share ParseKey, a key is accepted in any file and the last one read wins. CheckKey
 * compares a hash-and-CRC code of the device owner name to License.txt, and TrovaGiorno builds on
 * Distanza, a day count from 1 January 1901.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Cryptography;
using Microsoft.WindowsMobile.Status;

namespace DaldeTro
{
    static public class MyTool
    {
        [DllImport("coredll.dll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

        [DllImport("coredll.dll")]
        public static extern IntPtr GetDesktopWindow();

       
        /// <summary>
        /// Brings the desktop window to the foreground, passing the handle from GetDesktopWindow
        /// with its lowest bit set.
        /// </summary>
        public static void ShowTodayScreen()
        {
            IntPtr pWnd = MyTool.GetDesktopWindow();
            MyTool.SetForegroundWindow(new IntPtr(pWnd.ToInt64() | 1));
        }


        /// <summary>
        /// Returns a rectangle inside the picture with the same height-to-width ratio as maxWidth
        /// by maxHeight, for use as a source crop; only the ratio of the maximums is used, never
        /// their size. A picture relatively wider than the target keeps its full height and is
        /// cropped equally at both sides. A relatively taller one keeps its full width and is cut
        /// from the top edge down, since imgTop is always 0.
        /// </summary>
        public static Rectangle AdjustPictureSize(Image picture, int maxWidth, int maxHeight)
        {
            int imgWidth;
            int imgHeight;
            int imgLeft = 0;
            int imgTop = 0;

            float rateOfPicture = (float)picture.Height / (float)picture.Width;
            float rateOfMax = (float)maxHeight / (float)maxWidth;
            // Example: a picture 400 wide and 300 high with max 240 by 320 gives ratios 0.75 and
            // about 1.333. The width becomes 300 / 1.333 = 225, the height stays 300, and the left
            // edge is (400 - 225) / 2 = 87.
            if (rateOfPicture < rateOfMax)
            {
                imgWidth = Convert.ToInt32(picture.Height / rateOfMax);
                imgHeight = picture.Height;
                imgLeft = (picture.Width - imgWidth) / 2;
            }
            else if (rateOfPicture > rateOfMax)
            {
                imgWidth = picture.Width;
                // Example: a picture 300 wide and 400 high with max 320 by 240 gives rateOfMax
                // 0.75, so the height becomes 300 * 0.75 = 225, starting at row 0.
                imgHeight = Convert.ToInt32(picture.Width * rateOfMax);
            }
            else
            {
                imgWidth = picture.Width;
                imgHeight = picture.Height;
            }

            return new Rectangle(imgLeft, imgTop, imgWidth, imgHeight);
        }


        /// <summary>
        /// Doubles a control's position and size in place. Calling it twice on the same control
        /// multiplies them by four, so it must be applied only once per control.
        /// </summary>
        public static void ScaleControl(Control c)
        {
            c.Top *= 2;
            c.Left *= 2;
            c.Width *= 2;
            c.Height *= 2;
        }


        /// <summary>
        /// Draws a panel title as white text over a black copy shifted one unit right and down,
        /// inside a box 140 units wide that starts at x 63 for the shadow and x 62 for the white
        /// pass. Every coordinate is multiplied by ToVGA. A title measured wider than the box is
        /// split into two lines at its first space, with the rest, including any later spaces, on
        /// the second line. Otherwise the title is drawn once, centred both ways in a box 35 units
        /// high. A new Tahoma 11 bold font is made and released on each call.
        /// </summary>
        public static void ShowPanelTitle(Graphics gx, string title, int ToVGA)
        {
            Font fontTitle = new Font("Tahoma", 11, FontStyle.Bold);
            SizeF titleSize = gx.MeasureString(title, fontTitle); 

            if ((int)titleSize.Width > 140 * ToVGA)
            {
                string FstPart = null;
                string ScdPart = null;

                // Example: "New Appointment Category" yields FstPart "New", and ScdPart
                // "Appointment Category" after the i += 1 that skips the space.
                int i = 0;
                for (; i < title.Length; i++)
                {
                    if (title[i] == ' ') break;
                    FstPart += title[i];
                }
                i += 1;
                for (; i < title.Length; i++)
                {
                    ScdPart += title[i];
                }

                StringFormat shortTextFormat = new StringFormat();
                shortTextFormat.Alignment = StringAlignment.Center;
                shortTextFormat.LineAlignment = StringAlignment.Near;

                // Rendering string upper
                Rectangle rectText = new Rectangle(63 * ToVGA, 4 * ToVGA, 140 * ToVGA, 20 * ToVGA);
                Brush shadowText = Brushes.Black;
                gx.DrawString(FstPart, fontTitle, shadowText, rectText, shortTextFormat);

                // Rendering string lower
                rectText = new Rectangle(63 * ToVGA, 20 * ToVGA, 140 * ToVGA, 20 * ToVGA);
                gx.DrawString(ScdPart, fontTitle, shadowText, rectText, shortTextFormat);

                // Rendering string upper
                rectText = new Rectangle(62 * ToVGA, 3 * ToVGA, 140 * ToVGA, 20 * ToVGA);
                Brush centerText = Brushes.White;
                gx.DrawString(FstPart, fontTitle, centerText, rectText, shortTextFormat);

                // Rendering string lower
                rectText = new Rectangle(62 * ToVGA, 19 * ToVGA, 140 * ToVGA, 20 * ToVGA);
                gx.DrawString(ScdPart, fontTitle, centerText, rectText, shortTextFormat);
            }
            else
            {
                StringFormat shortTextFormat = new StringFormat();
                shortTextFormat.Alignment = StringAlignment.Center;
                shortTextFormat.LineAlignment = StringAlignment.Center;

                // Rendering shadow string
                Rectangle rectText = new Rectangle(63 * ToVGA, 4 * ToVGA, 140 * ToVGA, 35 * ToVGA);
                Brush shadowText = Brushes.Black;
                gx.DrawString(title, fontTitle, shadowText, rectText, shortTextFormat);

                // Rendering centered string
                rectText.Offset(-1 * ToVGA, -1 * ToVGA);
                Brush centerText = Brushes.White;
                gx.DrawString(title, fontTitle, centerText, rectText, shortTextFormat);
            }
            fontTitle.Dispose();
        }


        /// <summary>
        /// Builds the path from the program folder, Skins, the skin and the file name. Returns a
        /// new Bitmap, or null when the file does not exist, so callers such as
        /// CategoriesPanel.OnPaint must check for null.
        /// </summary>
        public static Bitmap LoadBitmap(string skin, string name)
        {
            string sImagePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/Skins/" + skin + "/" + name;

            if (File.Exists(sImagePath))
                return new Bitmap(sImagePath);
            else
                return null;
        }


        // Read all records from file 'ConfigFile.txt'
        public static void LoadSetupFile()
        {
            // Reads ConfigFile.txt beside the program line by line through ParseKey. A missing
            // file is skipped without notice, and every MainForm value keeps its default.
            string sFilename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/ConfigFile.txt";
            if (File.Exists(sFilename))
            {
                FileStream file = new FileStream(sFilename, FileMode.Open);
                TextReader fTex = new StreamReader(file);
                try
                {
                    // Peek returns -1 at the end of the stream, so the loop stops after the last
                    // line.
                    while (fTex.Peek() >= 0)
                    {
                        string line = fTex.ReadLine();
                        if (line != null)
                            ParseKey(line);
                    }
                }
                finally
                {
                    // Closing the reader also closes the underlying FileStream.
                    fTex.Close();
                }
            }
        }


        public static void LoadResStrings()
        {
            // Loads language texts from the Languages file named by MainForm.m_FileLanguage,
            // through the same ParseKey switch, so such a file can also set colours or settings.
            // If the file is missing, nothing changes.
            string sFilename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/Languages/" + MainForm.m_FileLanguage;
            if (File.Exists(sFilename))
            {
                FileStream file = new FileStream(sFilename, FileMode.Open);
                TextReader fTex = new StreamReader(file);
                try
                {
                    while (fTex.Peek() >= 0)
                    {
                        string line = fTex.ReadLine();
                        if (line != null)
                            ParseKey(line);
                    }
                }
                finally
                {
                    fTex.Close();
                }
            }
        }


        public static void LoadSkinColors()
        {
            // Loads colour values from Settings.txt in the current skin folder. m_PathSkin already
            // carries the resolution subfolder appended by ParseKey, so each resolution reads its
            // own settings file.
            string sFilename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/Skins/" + MainForm.m_PathSkin + "/Settings.txt";
            if (File.Exists(sFilename))
            {
                FileStream file = new FileStream(sFilename, FileMode.Open);
                TextReader fTex = new StreamReader(file);
                try
                {
                    while (fTex.Peek() >= 0)
                    {
                        string line = fTex.ReadLine();
                        if (line != null)
                            ParseKey(line);
                    }
                }
                finally
                {
                    fTex.Close();
                }
            }
        }


        /// <summary>
        /// Splits a comma-separated list into colorArray in order, dropping spaces. Each value must
        /// fit in a byte, since Convert.ToByte throws above 255, and colorArray needs room for
        /// every value or an IndexOutOfRangeException follows. Example: "255, 128, 0" stores 255 at
        /// index 0 at the first comma, 128 at index 1 at the second, and 0 at index 2.
        /// </summary>
        public static void StringToArrayColor(string value, ref byte[] colorArray)
        {
            string TmpStr = null;
            int i;
            int id = 0;

            for (i = 0; i < value.Length; i++)
            {
                if (value[i] == ',')
                {
                    colorArray[id] = Convert.ToByte(TmpStr);
                    id++;
                    TmpStr = "";
                    continue;
                }
                if (value[i] != ' ')
                    TmpStr += value[i];
            }

            // The last value has no comma after it, so it is stored here, after the loop.
            colorArray[id] = Convert.ToByte(TmpStr);
        }


        /// <summary>
        /// Uses the first three bytes as red, green and blue at full opacity. The array needs at
        /// least three elements, and any beyond those are ignored.
        /// </summary>
        public static Color ArrayValueToColor(byte[] colorArray)
        {
            return Color.FromArgb(colorArray[0], colorArray[1], colorArray[2]);
        }


        /// <summary>
        /// Removes every double quote anywhere in the text, not only the outer ones, then trims
        /// surrounding white space. For example, a value of "Save Now" in quotes with spaces around
        /// it becomes Save Now.
        /// </summary>
        static string LoadKeyValue(string subRecord)
        {
            string tmpString = "";
            for (int i = 0; i < subRecord.Length; i++)
            {
                if (subRecord[i] != '\"')
                    tmpString += subRecord[i];
            }
            return tmpString.Trim();
        }


        static void ParseKey(string record)
        {
            // Handles one line of the form name = value; lines that are empty, start with '#' or
            // a space, or hold no '=' are ignored. The name is every character before the first
            // '=', with spaces removed, and the value is the rest after it, passed through
            // LoadKeyValue, which makes an empty value an empty string. Unknown
            // names are ignored, names are case-sensitive, and a repeated name overwrites the
            // earlier value. Example: resCategory3 = "Work" stores Work at
            // MainForm.m_CategoriesValue[2].
            if (record.Length == 0 || record[0] == '#' || record[0] == ' ') return;
            record.Trim();

            string keyName = null;
            string keyValue = null;
            int i = 0;

            for (; i < record.Length; i++)
            {
                if (record[i] == '=') break;
                if (record[i] != ' ') keyName += record[i];
            }
            if (i == record.Length) return;
            // Substring starts one character past the '=' found by the loop above.
            keyValue = LoadKeyValue(record.Substring(i + 1));

            switch (keyName)
            {
                case "resOkButton":
                    MainForm.m_OkButton = keyValue;
                    break;
                case "resCancelButton":
                    MainForm.m_CancelButton = keyValue;
                    break;
                case "resCloseButton":
                    MainForm.m_CloseButton = keyValue;
                    break;
                case "resSendOkButton":
                    MainForm.m_SendOkButton = keyValue;
                    break;
                case "resMainTitle":
                    MainForm.m_MainTitle = keyValue;
                    break;
                case "resSubject":
                    MainForm.m_Subject = keyValue;
                    break;
                case "resLocation":
                    MainForm.m_Location = keyValue;
                    break;
                case "resDate":
                    MainForm.m_Date = keyValue;
                    break;
                case "resTime":
                    MainForm.m_Time = keyValue;
                    break;
                case "resRepeat":
                    MainForm.m_Repeat = keyValue;
                    break;
                case "resCategories":
                    MainForm.m_Categories = keyValue;
                    break;
                case "resAlarm":
                    MainForm.m_Alarm = keyValue;
                    break;
                case "resNote":
                    MainForm.m_Note = keyValue;
                    break;
                case "resDateTimeTitle":
                    MainForm.m_DateTimeTitle = keyValue;
                    break;
                case "resAllDay":
                    MainForm.m_AllDay = keyValue;
                    break;
                case "resSetYear":
                    MainForm.m_SetYear = keyValue;
                    break;
                case "resRepeatTitle":
                    MainForm.m_RepeatTitle = keyValue;
                    break;
                case "resNoRepeat":
                    // Repeat texts fill m_RepeatValue slots 0 to 4, in the order no repeat, daily,
                    // weekly, monthly, yearly.
                    MainForm.m_RepeatValue[0] = keyValue;
                    break;
                case "resDaily":
                    MainForm.m_RepeatValue[1] = keyValue;
                    break;
                case "resWeekly":
                    MainForm.m_RepeatValue[2] = keyValue;
                    break;
                case "resMonthly":
                    MainForm.m_RepeatValue[3] = keyValue;
                    break;
                case "resYearly":
                    MainForm.m_RepeatValue[4] = keyValue;
                    break;
                case "resCategoriesTitle":
                    MainForm.m_CategoriesTitle = keyValue;
                    break;
                // Category texts 1 to 6 go to slots 0 to 5. CategoriesPanel lists exactly these
                // six slots, and its Save button copies the text of the chosen slot.
                case "resCategory1":
                    MainForm.m_CategoriesValue[0] = keyValue;
                    break;
                case "resCategory2":
                    MainForm.m_CategoriesValue[1] = keyValue;
                    break;
                case "resCategory3":
                    MainForm.m_CategoriesValue[2] = keyValue;
                    break;
                case "resCategory4":
                    MainForm.m_CategoriesValue[3] = keyValue;
                    break;
                case "resCategory5":
                    MainForm.m_CategoriesValue[4] = keyValue;
                    break;
                case "resCategory6":
                    MainForm.m_CategoriesValue[5] = keyValue;
                    break;
                case "resAlarmTitle":
                    MainForm.m_AlarmTitle = keyValue;
                    break;
                case "resNoAlarm":
                    // Alarm texts use slots 0 to 8, with resAlarm1Day, handled further down,
                    // taking slot 8.
                    MainForm.m_AlarmValue[0] = keyValue;
                    break;
                case "resAlarm5Min":
                    MainForm.m_AlarmValue[1] = keyValue;
                    break;
                case "resAlarm15Min":
                    MainForm.m_AlarmValue[2] = keyValue;
                    break;
                case "resAlarm30Min":
                    MainForm.m_AlarmValue[3] = keyValue;
                    break;
                case "resAlarm45Min":
                    MainForm.m_AlarmValue[4] = keyValue;
                    break;
                case "resAlarm60Min":
                    MainForm.m_AlarmValue[5] = keyValue;
                    break;
                case "resAlarm2Hours":
                    MainForm.m_AlarmValue[6] = keyValue;
                    break;
                case "resAlarm6Hours":
                    MainForm.m_AlarmValue[7] = keyValue;
                    break;
                case "resNoteTile":
                    MainForm.m_NoteTitle = keyValue;
                    break;
                case "resAlarm1Day":
                    MainForm.m_AlarmValue[8] = keyValue;
                    break;
                case "resContactTitle":
                    MainForm.m_ContactTitle = keyValue;
                    break;
                case "resTuesday":
                    // Day names start with Tuesday at slot 0 and end with Monday at slot 6. This
                    // matches TrovaGiorno, whose result 0 falls on 1 January 1901, a Tuesday.
                    MainForm.m_DaysValue[0] = keyValue;
                    break;
                case "resWednesday":
                    MainForm.m_DaysValue[1] = keyValue;
                    break;
                case "resThursday":
                    MainForm.m_DaysValue[2] = keyValue;
                    break;
                case "resFriday":
                    MainForm.m_DaysValue[3] = keyValue;
                    break;
                case "resSaturday":
                    MainForm.m_DaysValue[4] = keyValue;
                    break;
                case "resSunday":
                    MainForm.m_DaysValue[5] = keyValue;
                    break;
                case "resMonday":
                    MainForm.m_DaysValue[6] = keyValue;
                    break;
                case "resJanuary":
                    // Month names fill slots 0 to 11, January first.
                    MainForm.m_MonthsValue[0] = keyValue;
                    break;
                case "resFebruary":
                    MainForm.m_MonthsValue[1] = keyValue;
                    break;
                case "resMarch":
                    MainForm.m_MonthsValue[2] = keyValue;
                    break;
                case "resApril":
                    MainForm.m_MonthsValue[3] = keyValue;
                    break;
                case "resMay":
                    MainForm.m_MonthsValue[4] = keyValue;
                    break;
                case "resJune":
                    MainForm.m_MonthsValue[5] = keyValue;
                    break;
                case "resJuly":
                    MainForm.m_MonthsValue[6] = keyValue;
                    break;
                case "resAugust":
                    MainForm.m_MonthsValue[7] = keyValue;
                    break;
                case "resSeptember":
                    MainForm.m_MonthsValue[8] = keyValue;
                    break;
                case "resOctober":
                    MainForm.m_MonthsValue[9] = keyValue;
                    break;
                case "resNovember":
                    MainForm.m_MonthsValue[10] = keyValue;
                    break;
                case "resDecember":
                    MainForm.m_MonthsValue[11] = keyValue;
                    break;
                case "resTextSendSms":
                    MainForm.m_TextSendSms = keyValue;
                    break;
                case "resTextOptions":
                    MainForm.m_TextOptions = keyValue;
                    break;
                case "resTextExit":
                    MainForm.m_TextExit = keyValue;
                    break;
                case "resTextHide":
                    MainForm.m_TextHide = keyValue;
                    break;
                case "resTextAbout":
                    MainForm.m_TextAbout = keyValue;
                    break;
                case "resTextCloseMenu":
                    MainForm.m_TextCloseMenu = keyValue;
                    break;
                case "resMsgExitProgram":
                    MainForm.m_MsgExitProgram = keyValue;
                    break;
                case "resMsgErrSubject":
                    MainForm.m_MsgErrSubject = keyValue;
                    break;
                case "resMsgErrDate":
                    MainForm.m_MsgErrDate = keyValue;
                    break;
                case "resMsgDateSaved":
                    MainForm.m_MsgDateSaved = keyValue;
                    break;
                case "resMsgDateAlreadySaved":
                    MainForm.m_MsgDateAlreadySaved = keyValue;
                    break;
                case "resMsgClose":
                    MainForm.m_MsgClose = keyValue;
                    break;
                case "resMsgErrLoadImg":
                    MainForm.m_MsgErrLoadImg = keyValue;
                    break;
                case "resMsgErrLicense":
                    MainForm.m_MsgErrLicense = keyValue;
                    break;
                case "resMsgSmsSent":
                    MainForm.m_MsgSmsSent = keyValue;
                    break;
                case "resMsgSmsTooLarge":
                    MainForm.m_MsgSmsTooLarge = keyValue;
                    break;
                case "FileLanguage":
                    MainForm.m_FileLanguage = keyValue;
                    break;
                case "Vibration":
                    // Only the exact text 0 turns vibration off; any other value turns it on.
                    if (keyValue == "0")
                    {
                        MainForm.m_bVibrationON = false;
                    }
                    else
                    {
                        MainForm.m_bVibrationON = true;
                    }
                    break;
                case "PathSkin":
                    // The skin name gets a resolution subfolder chosen by MainForm.m_ScreenHeight:
                    // 320 gives QVGA, 400 WQVGA, 640 VGA and 800 WVGA. Any other height leaves the
                    // name as it is. The screen height must therefore be known before this line is
                    // parsed, and CategoriesPanel.SetVGAMode later tests the WQVGA and WVGA
                    // endings.
                    if (MainForm.m_ScreenHeight == 320)
                        keyValue = keyValue + "/QVGA";
                    else if (MainForm.m_ScreenHeight == 400)
                        keyValue = keyValue + "/WQVGA";
                    else if (MainForm.m_ScreenHeight == 640)
                        keyValue = keyValue + "/VGA";
                    else if (MainForm.m_ScreenHeight == 800)
                        keyValue = keyValue + "/WVGA";
                    MainForm.m_PathSkin = keyValue; 
                    break;
                case "resMainTextButtons":
                    // Colour keys parse a comma list into the matching MainForm byte array in
                    // place, and ArrayValueToColor later reads its first three bytes.
                    StringToArrayColor(keyValue, ref MainForm.resMainTextButtons);
                    break;
                case "resMainTextDetails":
                    StringToArrayColor(keyValue, ref MainForm.resMainTextDetails);
                    break;
                case "resMainScrollBar":
                    StringToArrayColor(keyValue, ref MainForm.resMainScrollBar);
                    break;
                case "resMainInputTextNormal":
                    StringToArrayColor(keyValue, ref MainForm.resMainInputTextNormal);
                    break;
                case "resMainInputTextGrayed":
                    StringToArrayColor(keyValue, ref MainForm.resMainInputTextGrayed);
                    break;
                case "resMainInputTextBackground":
                    StringToArrayColor(keyValue, ref MainForm.resMainInputTextBackground);
                    break;
                case "resDateTextDescriptions":
                    StringToArrayColor(keyValue, ref MainForm.resDateTextDescriptions);
                    break;
                case "resDateTextDetails":
                    StringToArrayColor(keyValue, ref MainForm.resDateTextDetails);
                    break;
                case "resDateTextPicker":
                    StringToArrayColor(keyValue, ref MainForm.resDateTextPicker);
                    break;
                case "resRepeatTextNormal":
                    StringToArrayColor(keyValue, ref MainForm.resRepeatTextNormal);
                    break;
                case "resRepeatTextSelected":
                    StringToArrayColor(keyValue, ref MainForm.resRepeatTextSelected);
                    break;
                case "resRepeatScrollbar":
                    StringToArrayColor(keyValue, ref MainForm.resRepeatScrollbar);
                    break;
                case "resCategoriesTextNormal":
                    StringToArrayColor(keyValue, ref MainForm.resCategoriesTextNormal);
                    break;
                case "resCategoriesTextSelected":
                    StringToArrayColor(keyValue, ref MainForm.resCategoriesTextSelected);
                    break;
                case "resCategoriesScrollbar":
                    StringToArrayColor(keyValue, ref MainForm.resCategoriesScrollbar);
                    break;
                case "resAlarmTextNormal":
                    StringToArrayColor(keyValue, ref MainForm.resAlarmTextNormal);
                    break;
                case "resAlarmTextSelected":
                    StringToArrayColor(keyValue, ref MainForm.resAlarmTextSelected);
                    break;
                case "resAlarmScrollbar":
                    StringToArrayColor(keyValue, ref MainForm.resAlarmScrollbar);
                    break;
                case "resNoteInputText":
                    StringToArrayColor(keyValue, ref MainForm.resNoteInputText);
                    break;
                case "resOptionMenuTextNormal":
                    StringToArrayColor(keyValue, ref MainForm.resOptionMenuTextNormal);
                    break;
                case "resOptionMenuTextSelected":
                    StringToArrayColor(keyValue, ref MainForm.resOptionMenuTextSelected);
                    break;
                case "resContactName":
                    StringToArrayColor(keyValue, ref MainForm.resContactName);
                    break;
                case "resContactNumber":
                    StringToArrayColor(keyValue, ref MainForm.resContactNumber);
                    break;
                case "resContactScrollbar":
                    StringToArrayColor(keyValue, ref MainForm.resContactScrollbar);
                    break;
                case "resContactSelected":
                    StringToArrayColor(keyValue, ref MainForm.resContactSelected);
                    break;
            }
        }

        /// <summary>
        /// Returns the MD5 hash of data followed by sKey, encoded with the system's default code
        /// page, as 32 upper-case hexadecimal characters. BitConverter separates the bytes with
        /// dashes, which are removed here. The same inputs always give the same text.
        /// </summary>
        static public string EncryptString(string data, string sKey)
        {
            MD5CryptoServiceProvider x = new MD5CryptoServiceProvider();
            byte[] bs = Encoding.Default.GetBytes(data + sKey);
            bs = x.ComputeHash(bs);
            return BitConverter.ToString(bs).Replace("-", "");
        }


        /// <summary>
        /// Returns true only when the first line of License.txt equals, character for character, a
        /// code derived from the device owner name. ReverseKey combines the four key parts,
        /// EncryptString hashes the owner name with that key, and the hex text goes through
        /// CRC32.ComputeChecksum, whose result is turned into a string. A missing licence file
        /// makes LoadKey return null, and so the result is false.
        /// </summary>
        static public bool CheckKey()
        {
            string s1 = "KEY_PART_1";
            string s2 = "KEY_PART_2";
            string s3 = "KEY_PART_3";
            string s4 = "KEY_PART_4";

            string sKey = MyTool.ReverseKey(s1, s2, s3, s4);
            string enCryp = MyTool.EncryptString(SystemState.OwnerName, sKey);

            CRC32 crc32 = new CRC32();
            byte[] bytes;
            // The hex text holds only ASCII characters, so it converts to one byte per character.
            bytes = Encoding.ASCII.GetBytes(enCryp);
            enCryp = Convert.ToString(crc32.ComputeChecksum(bytes));
            if (enCryp == MyTool.LoadKey())
                return true;
            else
                return false;
        }


        /// <summary>
        /// Joins the parts in reverse order, s4 first, then reverses the characters of the whole.
        /// Example: parts "ab", "cd", "ef", "gh" give "ghefcdab" and then "badcfehg", which is s1
        /// to s4 in order with each part reversed in place.
        /// </summary>
        static public string ReverseKey(string s1, string s2, string s3, string s4)
        {
            string s = s4 + s3 + s2 + s1;
            string r = "";
            for (int i = s.Length - 1; i >= 0; i--)
            {
                r += s[i];
            }

            return r;
        }


        /// <summary>
        /// Returns only the first line of License.txt beside the program, not trimmed, so trailing
        /// spaces make CheckKey fail. It returns null when the file is missing or empty.
        /// </summary>
        static public string LoadKey()
        {
            // Validation code used to check key
            string sFilename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "/License.txt";
            if (File.Exists(sFilename))
            {
                FileStream file = new FileStream(sFilename, FileMode.Open);
                TextReader fTex = new StreamReader(file);
                string line = fTex.ReadLine();
                fTex.Close();
                return line;
            }
            else
                return null;
        }


        /// <summary>
        /// Returns the weekday of day g, month m, year a as Distanza modulo 7, where 0 is the
        /// weekday of 1 January 1901 and of every seventh day after it. Example: 1 March 1902 is
        /// 424 days on, and 424 % 7 gives 4.
        /// </summary>
        public static int TrovaGiorno(int g, int m, int a)
        {
            long g1 = Distanza(g, m, a);
            g1 = g1 % 7;
            return Convert.ToInt16(g1);
        }


        /// <summary>
        /// Returns true exactly when the year divides by 4; Distanza relies on this both for whole
        /// years and for February.
        /// </summary>
        public static bool Bisestile(int a)
        {
            if (a % 4 == 0)
                return true;
            else
                return false;
        }


        /// <summary>
        /// Counts the days from 1 January 1901 to day g of month m of year a. It adds the whole
        /// years from 1901 up to a, the whole months before m in year a, then g - 1. The loops stop
        /// only on equality, so a must be 1901 or later and m between 1 and 12. Example: 1 March
        /// 1902 adds 365 for 1901, 31 for January and 28 for February 1902, then 1 - 1, giving 424.
        /// </summary>
        public static long Distanza(int g, int m, int a)
        {
            int anni = 1901;
            int mesi = 1;
            long g1 = 0;
            for (; anni != a; anni++)
            {
                if (MyTool.Bisestile(anni))
                    g1 += 366;
                else
                    g1 += 365;
            }
            for (; mesi != m; mesi++)
            {
                switch (mesi)
                {
                    case 1:
                    case 3:
                    case 5:
                    case 7:
                    case 8:
                    case 10:
                    case 12:
                        g1 += 31;
                        break;
                    case 2:
                        if (MyTool.Bisestile(a))
                            g1 += 29;
                        else
                            g1 += 28;
                        break;
                    case 4:
                    case 6:
                    case 9:
                    case 11:
                        g1 += 30;
                        break;
                }
            }
            // Subtracting 1 makes the first of a month add nothing, so 1 January 1901 is day 0.
            g1 = g1 + g - 1;
            return g1;
        }
    }
}
