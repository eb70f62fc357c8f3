/*
 * Stand-in for the phone's SMS interception (Microsoft.WindowsMobile.PocketOutlook.
 * MessageInterception): EnableApplicationLauncher records the id, the helper's path and the
 * condition as one line id|path|property|comparison|value in launchers.txt in the Pocket Outlook
 * stand-in's store folder; registering an id again replaces its line.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Microsoft.WindowsMobile.PocketOutlook.MessageInterception
{
    public enum InterceptionAction { Notify = 1, NotifyAndDelete = 2 }

    public enum MessageProperty { Body = 1, Sender = 2, Subject = 3 }

    public enum MessagePropertyComparisonType { Equal = 0, NotEqual = 1, Contains = 2, StartsWith = 3, EndsWith = 4 }

    public class MessageCondition
    {
        public MessageProperty Property;
        public MessagePropertyComparisonType ComparisonType;
        public string ComparisonValue;
        public bool CaseSensitive;

        public MessageCondition(MessageProperty property, MessagePropertyComparisonType comparisonType, string comparisonValue, bool caseSensitive)
        {
            Property = property;
            ComparisonType = comparisonType;
            ComparisonValue = comparisonValue;
            CaseSensitive = caseSensitive;
        }
    }

    public class MessageInterceptor
    {
        public MessageCondition MessageCondition;

        public MessageInterceptor(InterceptionAction action, bool useFormThread)
        {
        }

        /// <summary>
        /// The real call makes the phone start the helper when a matching message arrives. This
        /// stub only writes the line, never starts anything and leaves CaseSensitive out.
        /// </summary>
        public void EnableApplicationLauncher(string applicationId, string applicationPath)
        {
            string file = Store.File("launchers.txt");
            List<string> lines = new List<string>();
            if (File.Exists(file))
            {
                foreach (string line in File.ReadAllLines(file))
                {
                    if (!line.StartsWith(applicationId + "|"))
                        lines.Add(line);
                }
            }
            MessageCondition c = MessageCondition;
            lines.Add(applicationId + "|" + applicationPath + "|" + c.Property + "|" + c.ComparisonType + "|" + c.ComparisonValue);
            File.WriteAllLines(file, lines.ToArray());
        }
    }
}
