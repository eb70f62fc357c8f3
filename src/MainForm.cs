/*
 * Hosts every panel of the application and keeps the state they share in static fields: the
 * appointment being edited, localised texts, skin colour entries, layout values and the panel
 * instances. The constructor chooses scale and layout values from the screen height, runs the
 * trial and version check in the registry, loads setup, language strings and skin colours through
 * MyTool, then creates the main and date panels and fills in the default appointment. When the
 * form loads it brings the main panel forward and registers a message interceptor that starts a
 * helper executable. Panels are switched through ShowPanel, which pushes the stored selection into
 * a panel before showing it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using Microsoft.Win32;
using System.IO;
using Microsoft.WindowsMobile.PocketOutlook;
using Microsoft.WindowsMobile.PocketOutlook.MessageInterception;
using System.Reflection;


namespace DaldeTro
{
	/// <summary>
	/// Summary description for MainForm.
	/// </summary>
	public class MainForm : System.Windows.Forms.Form
	{
		private System.ComponentModel.IContainer components;
		
		// Questa parte non va tradotta
		static public bool b_AppIsSaved = false;
        static public bool b_AllDayEvent = false;

		// APPLICATION PARAMETERS
		static public bool m_bVibrationON = true;
		/// <summary>
		/// Value MyTool.Distanza returns for today's date, compared with the value stored on the
		/// first trial run.
		/// </summary>
		private long NumberOfDays;				
		private string ExpiredPeriod = "Expired period for trial version. Please visit our website www.vendor.example and buy a complete license. To enter license code, please run SetConfig tool in the DaldeTro folder.";

		static public string m_Subject;
		static public string m_Location;
		static public string m_Date;
		static public string m_Time;
		static public string m_Repeat;
		static public string m_Categories;
		static public string m_Alarm;
		static public string m_Note;
        static public string m_AllDay;

		static public string m_SetYear;
		static public string m_OkButton;
        static public string m_SendOkButton;
		static public string m_CancelButton;
		static public string m_CloseButton;
		static public string m_DateParam;
		static public string m_TimeParam;
		static public byte[] resMainTextButtons = new byte[3];
		static public byte[] resMainTextDetails = new byte[3];
		static public byte[] resMainScrollBar = new byte[3];
		static public byte[] resMainInputTextNormal = new byte[3];
		static public byte[] resMainInputTextGrayed = new byte[3];
		static public byte[] resMainInputTextBackground = new byte[3];
		static public byte[] resDateTextDescriptions = new byte[3];
		static public byte[] resDateTextDetails = new byte[3];
		static public byte[] resDateTextPicker = new byte[3];
		static public byte[] resRepeatTextNormal = new byte[3];
		static public byte[] resRepeatTextSelected = new byte[3];
		static public byte[] resRepeatScrollbar = new byte[3];
		static public byte[] resCategoriesTextNormal = new byte[3];
		static public byte[] resCategoriesTextSelected = new byte[3];
		static public byte[] resCategoriesScrollbar = new byte[3];
		static public byte[] resAlarmTextNormal = new byte[3];
		static public byte[] resAlarmTextSelected = new byte[3];
		static public byte[] resAlarmScrollbar = new byte[3];
		static public byte[] resNoteInputText = new byte[3];
		static public byte[] resOptionMenuTextNormal = new byte[3];
		static public byte[] resOptionMenuTextSelected = new byte[3];
		static public byte[] resContactName = new byte[3];
		static public byte[] resContactNumber = new byte[3];
		static public byte[] resContactScrollbar = new byte[3];
		static public byte[] resContactSelected = new byte[3];
		static public string m_RepeatParam;
		static public string m_CategoriesParam;
		static public string m_AlarmParam;
		static public string m_NoteParam;
		static public string m_DateTimeTitle;
		static public string m_RepeatTitle;
		static public string m_CategoriesTitle;
		static public string m_AlarmTitle;
		static public string m_NoteTitle;
		static public string m_ContactTitle;

		static public string m_MsgExitProgram;		
		static public string m_MsgDateSaved;
		static public string m_MsgDateAlreadySaved;
		static public string m_MsgErrLicense;
		static public string m_MsgErrDate;
		static public string m_MsgErrSubject;	
		static public string m_MsgErrLoadImg;
		static public string m_MsgClose;
		static public string m_MsgSmsSent;
		static public string m_MsgSmsTooLarge;
		static public string m_TextSendSms;

		static public string m_TextOptions;
		static public string m_TextAbout;
		static public string m_TextExit;
		static public string m_TextHide;
		static public string m_TextCloseMenu;

		/// <summary>
		/// Name tables with 7 days, 12 months, 6 categories, 5 repeat and 9 alarm entries; days are
		/// indexed by the TrovaGiorno result, months by month minus one, and the last three by
		/// their stored index.
		/// </summary>
		static public string[] m_DaysValue = new string[7];
		static public string[] m_MonthsValue = new string[12];
		static public string[] m_CategoriesValue = new string[6];
		static public string[] m_RepeatValue = new string[5];
		static public string[] m_AlarmValue = new string[9];

		static public string m_MainTitle;

		static public int m_MinReminder;
		static public int m_Year;
		static public int m_Month;
		static public int m_Day;
		static public int m_Hour;
		static public int m_Minute;
		static public int m_DurationHours;
		static public int m_DurationMinutes;

		static public string AppVersion;

		// NEW
		private static string SMSClientAppName = "VeltetraSmsProc";
		static public string m_AppName = "DaldeTro";
		static public string m_RegistryCompanyInfo = "Example Company";
		static public string m_RegistryAppName  = "DaldeTro 3.1";
        static public string m_PathSkin = "Jungle";
        static public string m_FileLanguage = "English.txt";
                
		/// <summary>
		/// 1 for 320 and 400 pixel high screens and 2 for 640 and 800; panels multiply their QVGA
		/// layout constants by it when built, so it must be set before any panel is created.
		/// </summary>
		static public int c_SCALE_TOVGA = 1;
		
		/// <summary>
		/// Stored selections of the repeat, categories and alarm lists; ShowPanel copies them into
		/// the panels and SetDefaultParameters resets them to 0.
		/// </summary>
		static public int m_RepeatIndex = 0;
		static public int m_CategoriesIndex = 0;
		static public int m_AlarmIndex = 0;
		
		static public int m_ScreenHeight;
		static public int m_ButtonPosY;
		static public int m_KineticRadioHeight;
		
		// MAIN APPLICATION VARIABLES
		static public int m_PanelNumber = 0;
		static public MainPanel formMain;
		static public SetDatePanel formSetDate = null;
		static public RepeatPanel formRepeat = null;
		static public CategoriesPanel formCategories = null;
		static public AlarmPanel formAlarm = null;
		static public NotePanel formNote = null;
		static public OptionsPanel formOptions = null;
		static public ContactsPanel formContacts = null;
		static public DialogSendPanel  formDialogSend = null;
		static public NumberPanel formNumber;

		
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.SuspendLayout();
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(240, 320);
            this.Location = new System.Drawing.Point(0, 0);
            this.Name = "MainForm";
            this.Text = "DaldeTro";
			WindowState = FormWindowState.Maximized;			
			this.Load += new EventHandler(MainForm_Load);
			this.ResumeLayout(false);

		}
		#endregion

        public MainForm() 
        {
            InitializeComponent();

			// Controllo di trovarmi in una delle 4 risoluzioni supportate
			m_ScreenHeight = Screen.PrimaryScreen.Bounds.Height;
            // VGA and WVGA keep the same m_ButtonPosY and m_KineticRadioHeight as QVGA and HVGA
            // and differ from them only in c_SCALE_TOVGA.
            if (m_ScreenHeight == 320)
            {
				// QVGA
				c_SCALE_TOVGA = 1;
				m_ButtonPosY = 283;
				m_KineticRadioHeight = 200;

            }
			else if (m_ScreenHeight == 400)
			{
				// HVGA
				c_SCALE_TOVGA = 1;
				m_ButtonPosY = 363;
				m_KineticRadioHeight = 260;
			}
			else if (m_ScreenHeight == 640)
			{
				// VGA
				c_SCALE_TOVGA = 2;		
				m_ButtonPosY = 283;
				m_KineticRadioHeight = 200;
			}
			else if (m_ScreenHeight == 800)
			{
				// WVGA
				c_SCALE_TOVGA = 2;		
				m_ButtonPosY = 363;
				m_KineticRadioHeight = 260;
			}
			else
			{
				MessageBox.Show("The screen resolution of your device is not supported. Please contact us at www.vendor.example", m_AppName);
				Application.Exit();
			}


            // Runs before the language file is loaded, so its messages use the fixed English text
            // held in this class.
            CheckLicenseCode();
			// Carico la lingua in uso
			MyTool.LoadSetupFile();
			MyTool.LoadResStrings();
			MyTool.LoadSkinColors();

			// Carico il pannello principale
			if (formMain == null)
			{
				formMain = new MainPanel();
				Controls.Add(formMain);
			}
			// Reads the name tables and writes into the main panel's items, so it follows the
			// loads above and the creation of the main panel.
			SetDefaultParameters();

            // Carico il pannello per il setting di data, orario e durata
            formSetDate = new SetDatePanel();
            Controls.Add(formSetDate);
        }

        /// <summary>
        /// Resets the appointment to the current date and time with no repeat, no category and no
        /// alarm, and copies the matching texts into the main panel's items.
        /// </summary>
        static public void SetDefaultParameters()
        {
			int index;
			m_Day = DateTime.Now.Day;
			m_Month = DateTime.Now.Month;
			m_Hour = DateTime.Now.Hour;
            m_Minute = DateTime.Now.Minute;
			m_Year = DateTime.Now.Year;
			
            // Set Date and Time Parameters			
            index = MyTool.TrovaGiorno(m_Day, m_Month, m_Year);
			// For 5 March with TrovaGiorno returning 2, the text is the third day name, "5", the
			// third month name, a comma and the year; TrovaGiorno must return 0 to 6 for the
			// lookup to succeed.
			m_DateParam = m_DaysValue[index] + " " + m_Day + " " 
						+ m_MonthsValue[m_Month - 1] + ", " + Convert.ToString(m_Year);
			MainPanel.itemSetDateTime.Param1 = m_DateParam;

			MainPanel.itemSetDateTime.Param2 = DurationString();

            // Set default repeat parameter (no ripetizioni)
            m_RepeatIndex = 0;
			m_RepeatParam = m_RepeatValue[0];
			MainPanel.itemSetRepeat.Param1 = m_RepeatParam;
			
			// Set default category (no categoria)
			m_CategoriesIndex = 0;
			m_CategoriesParam = m_CategoriesValue[0];
			MainPanel.itemSetCategories.Param1 = m_CategoriesParam;
			
			// Set default alarm (no allarme)
			m_AlarmIndex = 0;
			m_AlarmParam = m_AlarmValue[0];
			MainPanel.itemSetAlarm.Param1 = m_AlarmParam;
			
			// Set default comment (none)
			MainPanel.itemSetNote.Param1 = m_NoteParam;
        }

		/// <summary>
		/// Rounds the minute down to a multiple of 5 and pads it to two digits, with equal start
		/// and end: 14:37 gives "14:35 - 14:35" and 9:03 gives "9:00 - 9:00", as the hour is not
		/// padded.
		/// </summary>
		static private string DurationString()
		{
			string Parameter;

			// Calcolo parametro della durata, minuti arrotondati a multipli di 5
			Parameter = "";
			int CurrentMinute = (m_Minute / 5) * 5;
			if (CurrentMinute < 10)
			{
				Parameter = "0";
			}
			Parameter += Convert.ToString(CurrentMinute);
			Parameter = Convert.ToString(m_Hour) + ":" + Parameter + " - " +
				Convert.ToString(m_Hour) + ":" + Parameter;

			return Parameter;
		}

        private void MainForm_Load(object sender, EventArgs e)
        {
			// The interceptor is registered again on every start, after the main panel is shown.
			ShowPanel(PanelName.Main);
			Register_SMSApplication();

        }

        /// <summary>
        /// Writes the assembly version under the company and application key in HKEY_LOCAL_MACHINE,
        /// creating the key if needed; when MyTool.CheckKey fails it ends the application after
        /// March, or when more than 15 days have passed since the first stored value.
        /// </summary>
        private void CheckLicenseCode()
        {
			AppVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
			
			// Setta la versione del codice (per la gestione da remoto)
			string m_keyCompleteName = @"Software\" + m_RegistryCompanyInfo + @"\" + m_RegistryAppName;
			RegistryKey m_SoftwareKey = Registry.LocalMachine.CreateSubKey(m_keyCompleteName);
			m_SoftwareKey.SetValue("Version", AppVersion);

			// Controlla se il numero di giorni è già stato salvato nello stato 
			// di questo PDA (parte valida per le versioni di prova)
			if (!MyTool.CheckKey())
			{
				// Controllo data - la versione di prova è valida solo fino alla fine di marzo
				if (DateTime.Now.Month > 3)
                {
					MessageBox.Show(ExpiredPeriod, m_AppName);
					Application.Exit();
                }

				string registryValue;
				// A missing value reads as "none", which marks the first run on this device and
				// stores today's value.
				registryValue = (string)m_SoftwareKey.GetValue("10310", "none");	// chiave = 10310

				// Ogni librerira memorizza il primo giorno in cui è stata caricata, per evitare
				// un uso che superi i 15 giorni, anche in caso di installazioni successive.
				NumberOfDays = MyTool.Distanza(DateTime.Now.Day, DateTime.Now.Month, DateTime.Now.Year);
				if (registryValue == "none")
				{
					m_SoftwareKey.SetValue("10310", NumberOfDays.ToString());	// chiave = 10310
				}
				else
				{
					// Example: a stored 100 and today's 112 give 12, which is allowed; 116 gives
					// 16 and ends the trial; a clock set back gives a negative result, which ends
					// it too.
					long res = Convert.ToInt64(NumberOfDays) - Convert.ToInt64(registryValue);
					if (res > 15 || res < 0)
					{
						MessageBox.Show(ExpiredPeriod, m_AppName);
						m_SoftwareKey.Close();
						Application.Exit();
					}
				}

			}

			m_SoftwareKey.Close();

        }

        private void Register_SMSApplication()
        {

            // Registers this process/dll to handle SMS messages that contain a prefix text.
            // The text I am looking for is: "I:"
            // When an SMS arrives and this process is launched with a parameter of the message text
            // SAMPLE: Your SMS message is "I: HELLO123" then 'HELLO123' is passed to the executable.
            
            // get the app and path
            string pocketCalSMSapp = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\VeltetraSmsProc.exe";
			
			bool bTest = false;

            if (!bTest)
			{
                //create a message interceptor
                MessageInterceptor interceptor = new MessageInterceptor(InterceptionAction.NotifyAndDelete, true);

                // look only for "I:" to process
                interceptor.MessageCondition = new MessageCondition(MessageProperty.Body,MessagePropertyComparisonType.StartsWith,"I:", false);
                // Stores the launcher registration under the given id, so the helper is started
                // for matching messages even while this application is not running.
                interceptor.EnableApplicationLauncher(SMSClientAppName, pocketCalSMSapp);
			}

        }

        /// <summary>
        /// Only the main and date panels are created in this class; every other panel field must be
        /// assigned before its case is used, or the call fails on a null reference.
        /// </summary>
        static public void ShowPanel(PanelName name)
		{
			switch(name)
			{
				case PanelName.Main:
					m_PanelNumber = 0;
					formMain.BringToFront();
					break;
				case PanelName.SetDate:
					m_PanelNumber = 1;
					formSetDate.UpdateOption();
					formSetDate.BringToFront();
					break;
				case PanelName.Repeat:
					m_PanelNumber = 2;	
					// Copying the stored index before UpdateOption makes the list open on the
					// saved choice.
					formRepeat.m_Index = m_RepeatIndex;
					formRepeat.UpdateOption();
					formRepeat.BringToFront();
					break;
				case PanelName.Categories:
					m_PanelNumber = 3;			
					formCategories.m_Index = m_CategoriesIndex;
					formCategories.UpdateOption();
					formCategories.BringToFront();
					break;
				case PanelName.Alarm:
					m_PanelNumber = 4;
					formAlarm.m_Index = m_AlarmIndex;
					formAlarm.UpdateOption();
					formAlarm.BringToFront();
					break;
				case PanelName.Note:
					m_PanelNumber = 5;			
					// The note box is refilled from m_NoteParam each time the panel opens.
					formNote.tb_Note.Text = m_NoteParam;
					formNote.BringToFront();
					break;
				case PanelName.Options:
					m_PanelNumber = 6;			
					formOptions.BringToFront();
					break;
				case PanelName.Contacts:
					m_PanelNumber = 7;			
					formContacts.BringToFront();
					break;
				case PanelName.DialogSend:
					m_PanelNumber = 8;			
					formDialogSend.BringToFront();
					break;
				case PanelName.NumberSIP:
					m_PanelNumber = 9;
					formNumber.BringToFront();
					break;					

				default:
					break;
			}
			return;

		}

 	}

}
