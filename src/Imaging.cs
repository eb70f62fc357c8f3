/*
 * COM interfaces of the phone's imaging library. The panels create the factory by its class id
 * and draw the images it returns on a device context. Calls go by vtable slot, so the order of the
 * methods must stay as on the device; only CreateImageFromFile and Draw are called.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

namespace DaldeTro
{
    [ComImport, Guid("327ABDA7-072B-11D3-9D7B-0000F81EF32E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IImagingFactory
    {
        void CreateImageFromStream();
        void CreateImageFromFile([MarshalAs(UnmanagedType.LPWStr)] string filename, out IImage image);
    }

    [ComImport, Guid("327ABDA9-072B-11D3-9D7B-0000F81EF32E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IImage
    {
        void GetPhysicalDimension();
        void GetImageInfo();
        void SetImageFlags();
        /// <summary>
        /// dstRect holds left, top, right and bottom in the four fields of the Rectangle.
        /// </summary>
        void Draw(IntPtr hdc, ref Rectangle dstRect, IntPtr srcRect);
    }
}
