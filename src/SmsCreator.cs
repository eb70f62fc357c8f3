/*
 * Builds the text of the SMS that proposes an appointment to a contact. The text starts with "I:",
 * the prefix for which MainForm.Register_SMSApplication registers the helper, so the receiving
 * phone hands the message on; the fields follow, separated by '|'.
 */
using System;
using System.Globalization;
using Microsoft.WindowsMobile.PocketOutlook;

namespace DaldeTro
{
    public static class SmsCreator
    {
        /// <summary>
        /// Example: subject "Dentist", location "Rome", start 5 March 2027 at 9:30 and one hour
        /// give "I:Dentist|Rome|202703050930|60".
        /// </summary>
        public static void SmsCreateProposalMessages(Appointment appointment, ref string message)
        {
            message = "I:" + appointment.Subject + "|" + appointment.Location + "|" +
                appointment.Start.ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture) + "|" +
                Convert.ToString((int)appointment.Duration.TotalMinutes);
        }
    }
}
