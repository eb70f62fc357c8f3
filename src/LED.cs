/*
 * Touch feedback: switches the phone's vibrator, which the notification LED driver exposes as one
 * of its LEDs, on for the given time and off again.
 */
using System.Runtime.InteropServices;
using System.Threading;

namespace DaldeTro
{
    public class LED
    {
        private const int NLED_SETTINGS_INFO_ID = 2;
        private const uint VIBRATOR_LED = 1;

        private struct NLED_SETTINGS_INFO
        {
            public uint LedNum;
            public uint OffOnBlink;
            public int TotalCycleTime;
            public int OnTime;
            public int OffTime;
            public int MetaCycleOn;
            public int MetaCycleOff;
        }

        [DllImport("coredll.dll")]
        private static extern bool NLedSetDevice(int nDeviceId, ref NLED_SETTINGS_INFO info);

        /// <summary>
        /// Vibrates for the given number of milliseconds.
        /// </summary>
        public void Vibrate(int milliseconds)
        {
            SetVibrator(1);
            Thread.Sleep(milliseconds);
            SetVibrator(0);
        }

        private void SetVibrator(uint state)
        {
            NLED_SETTINGS_INFO info = new NLED_SETTINGS_INFO();
            info.LedNum = VIBRATOR_LED;
            info.OffOnBlink = state;
            NLedSetDevice(NLED_SETTINGS_INFO_ID, ref info);
        }
    }
}
