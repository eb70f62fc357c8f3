/*
 * Stand-in for the phone's status store (Microsoft.WindowsMobile.Status): the device owner's name
 * is the name of this machine's user.
 */
using System;

namespace Microsoft.WindowsMobile.Status
{
    public static class SystemState
    {
        public static string OwnerName
        {
            get { return Environment.UserName; }
        }
    }
}
