/*
 * Stand-in for the phone's Pocket Outlook store (Microsoft.WindowsMobile.PocketOutlook): only the
 * members the two programs call. The store is a folder of plain text files, named by the
 * environment variable POCKETOUTLOOK_STORE, else the folder PocketOutlook beside the running
 * program. appointments.txt gets one line per Update, contacts.txt holds one contact per line
 * (file-as name|mobile number|optional picture file), outbox.txt gets one line per sent SMS.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;

namespace Microsoft.WindowsMobile.PocketOutlook
{
    public enum RecurrenceType { NoRecurrence, Daily, Weekly, Monthly, Yearly }

    [Flags]
    public enum DaysOfWeek { None = 0, Sunday = 1, Monday = 2, Tuesday = 4, Wednesday = 8, Thursday = 16, Friday = 32, Saturday = 64 }

    public enum Month { January = 1, February, March, April, May, June, July, August, September, October, November, December }

    public static class Store
    {
        /// <summary>
        /// This is not a library member. The variable is read on every access and the folder is
        /// created when absent, so setting POCKETOUTLOOK_STORE between runs moves all later reads
        /// and writes to the new folder.
        /// </summary>
        public static string Folder
        {
            get
            {
                string folder = Environment.GetEnvironmentVariable("POCKETOUTLOOK_STORE");
                if (String.IsNullOrEmpty(folder))
                    folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PocketOutlook");
                Directory.CreateDirectory(folder);
                return folder;
            }
        }

        public static string File(string name)
        {
            return Path.Combine(Folder, name);
        }
    }

    public class OutlookSession
    {
        public AppointmentFolder Appointments = new AppointmentFolder();
        public ContactFolder Contacts = new ContactFolder();
    }

    public class AppointmentFolder
    {
        public AppointmentItemCollection Items = new AppointmentItemCollection();
    }

    public class AppointmentItemCollection
    {
        public Appointment AddNew()
        {
            return new Appointment();
        }
    }

    public class AppointmentRecurrence
    {
        public RecurrenceType RecurrenceType = RecurrenceType.NoRecurrence;
        public DaysOfWeek DaysOfWeekMask;
        public bool NoEndDate;
        public int DayOfMonth;
        public Month MonthOfYear;
    }

    public class Appointment
    {
        public string Subject = "";
        public string Location = "";
        public DateTime Start;
        public TimeSpan Duration;
        public string Body = "";
        public string Categories = "";
        public bool ReminderSet;
        public int ReminderMinutesBeforeStart;
        public bool AllDayEvent;
        public AppointmentRecurrence RecurrencePattern = new AppointmentRecurrence();

        /// <summary>Appends the appointment as one line to appointments.txt in the store.</summary>
        public void Update()
        {
            AppointmentRecurrence r = RecurrencePattern;
            string line = String.Format(CultureInfo.InvariantCulture,
                "Subject={0}|Location={1}|Start={2:yyyy-MM-dd HH:mm}|Duration={3}|Body={4}|Categories={5}|ReminderSet={6}|ReminderMinutes={7}|AllDay={8}|Recurrence={9}|DaysOfWeek={10}|DayOfMonth={11}|MonthOfYear={12}|NoEndDate={13}",
                Subject, Location, Start, (int)Duration.TotalMinutes, (Body ?? "").Replace("\r", "").Replace("\n", "\\n"),
                Categories, ReminderSet, ReminderMinutesBeforeStart, AllDayEvent,
                r.RecurrenceType, r.DaysOfWeekMask, r.DayOfMonth, (int)r.MonthOfYear, r.NoEndDate);
            System.IO.File.AppendAllText(Store.File("appointments.txt"), line + Environment.NewLine);
        }
    }

    public class Contact
    {
        public string FileAs;
        public string MobileTelephoneNumber;
        public Image Picture;
    }

    public class ContactFolder
    {
        /// <summary>
        /// The collection is rebuilt from contacts.txt on each read, so lines written after start
        /// are seen. A line with no bar gets an empty number, and a picture name is opened as a
        /// Bitmap from the store folder.
        /// </summary>
        public ContactCollection Items
        {
            get
            {
                ContactCollection all = new ContactCollection();
                string file = Store.File("contacts.txt");
                if (!System.IO.File.Exists(file))
                    return all;
                foreach (string line in System.IO.File.ReadAllLines(file))
                {
                    if (line.Trim().Length == 0)
                        continue;
                    string[] parts = line.Split('|');
                    Contact c = new Contact();
                    c.FileAs = parts[0].Trim();
                    c.MobileTelephoneNumber = parts.Length > 1 ? parts[1].Trim() : "";
                    if (parts.Length > 2 && parts[2].Trim().Length > 0)
                        c.Picture = new Bitmap(Path.Combine(Store.Folder, parts[2].Trim()));
                    all.Add(c);
                }
                return all;
            }
        }
    }

    public class ContactCollection
    {
        private List<Contact> m_items = new List<Contact>();

        public int Count { get { return m_items.Count; } }
        public Contact this[int index] { get { return m_items[index]; } }

        internal void Add(Contact c)
        {
            m_items.Add(c);
        }

        /// <summary>
        /// Keeps the contacts that match a filter of the form [Field] = "value" or
        /// [Field] &lt;&gt; "value", on FileAs or MobileTelephoneNumber.
        /// </summary>
        public ContactCollection Restrict(string filter)
        {
            Match m = Regex.Match(filter, "^\\s*\\[(\\w+)\\]\\s*(=|<>)\\s*\"(.*)\"\\s*$");
            if (!m.Success)
                throw new ArgumentException("Unsupported filter: " + filter);
            string field = m.Groups[1].Value;
            bool equal = m.Groups[2].Value == "=";
            string value = m.Groups[3].Value;

            ContactCollection result = new ContactCollection();
            foreach (Contact c in m_items)
            {
                string current;
                if (field == "MobileTelephoneNumber")
                    current = c.MobileTelephoneNumber;
                else if (field == "FileAs")
                    current = c.FileAs;
                else
                    throw new ArgumentException("Unknown field: " + field);
                // A null field counts as empty, so a filter of [MobileTelephoneNumber] <> "" would
                // drop contacts without a number, such as Bob| in the contacts test.
                if (((current ?? "") == value) == equal)
                    result.Add(c);
            }
            return result;
        }
    }

    public class SmsException : Exception
    {
        public SmsException(string message) : base(message) { }
    }

    public class SmsMessage
    {
        private string m_To;
        private string m_Body;

        public SmsMessage(string to, string body)
        {
            m_To = to;
            m_Body = body;
        }

        /// <summary>Appends the number and the body to outbox.txt in the store.</summary>
        public void Send()
        {
            if (String.IsNullOrEmpty(m_To))
                throw new SmsException("No recipient number.");
            System.IO.File.AppendAllText(Store.File("outbox.txt"), m_To + "|" + m_Body.Replace("\n", "\\n") + Environment.NewLine);
        }
    }
}
