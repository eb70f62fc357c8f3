/*
 * Native calls into the phone's core library (coredll) and the constants the panels pass to them.
 */
using System;
using System.Runtime.InteropServices;

namespace DaldeTro
{
    /// <summary>
    /// Field order and byte sizes follow the Win32 BLENDFUNCTION structure, which AlphaBlend takes
    /// by value.
    /// </summary>
    public struct BlendFunction
    {
        public byte BlendOp;
        public byte BlendFlags;
        /// <summary>
        /// 255 blends the source fully opaque, and 0 leaves the destination unchanged.
        /// </summary>
        public byte SourceConstantAlpha;
        public byte AlphaFormat;
    }

    public static class BLENDOP
    {
        public const byte AC_SRC_OVER = 0x00;
    }

    public static class AC_BLEND
    {
        public const byte Zero = 0x00;
    }

    public static class AC_FORMAT
    {
        /// <summary>
        /// Zero makes AlphaBlend ignore per-pixel alpha and use only SourceConstantAlpha.
        /// </summary>
        public const byte Zero = 0x00;
    }

    public static class KeyEvent
    {
        /// <summary>
        /// Flag for a key event that marks a key's release rather than its press.
        /// </summary>
        public const int KEYEVENTF_KEYUP = 0x0002;
    }

    public static class PlatformAPIs
    {
        public const byte AC_SRC_OVER = 0x00;

        [DllImport("coredll.dll")]
        public static extern bool AlphaBlend(IntPtr hdcDest, int xDest, int yDest, int cxDest, int cyDest,
            IntPtr hdcSrc, int xSrc, int ySrc, int cxSrc, int cySrc, BlendFunction blendFunction);
    }
}
