/*
 * Declares the Win32 calls used for screen capture: GetWindowRect fills RECT with a window's
 * screen bounds, user32 supplies the desktop window and its device context, and gdi32 builds a
 * memory DC and bitmap and copies pixels with BitBlt. Each DC or bitmap handle obtained through
 * these calls must be released or deleted by the caller.
 */
using System;
using System.Runtime.InteropServices;

namespace LorvoBex.GoogleEarthTools
{

    /// <summary>
    /// The field order matches the Win32 RECT layout that GetWindowRect fills, so it must not
    /// change; width is Right minus Left, so 100 and 740 give 640.
    /// </summary>
    public struct RECT
    {
        public int Left;        // x position of upper-left corner
        public int Top;         // y position of upper-left corner
        public int Right;       // x position of lower-right corner
        public int Bottom;      // y position of lower-right corner
    }

    /// <summary>
    /// The win32 GDI32 IO functinos
    /// </summary>
    internal class gdi32
    {
        /// <summary>
        /// SRCCOPY makes BitBlt copy source pixels unchanged into the destination.
        /// </summary>
        internal const int SRCCOPY = 0x00CC0020; // BitBlt dwRop parameter

        [DllImport("gdi32.dll")]
        internal static extern IntPtr DeleteDC(IntPtr hDc);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr DeleteObject(IntPtr hDc);

        [DllImport("gdi32.dll")]
        internal static extern bool BitBlt(IntPtr hdcDest, int xDest, int yDest, int
            wDest, int hDest, IntPtr hdcSource, int xSrc, int ySrc, int RasterOp);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr CreateCompatibleBitmap(IntPtr hdc, int nWidth,
            int nHeight);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr CreateCompatibleDC(IntPtr hdc);

        [DllImport("gdi32.dll")]
        internal static extern IntPtr SelectObject(IntPtr hdc, IntPtr bmp);

        internal gdi32()
        {
        }
    }

    /// <summary>
    /// The win32 USER32 window functions
    /// </summary>
    internal class user32
    {
        [DllImport("user32.dll")]
        internal static extern IntPtr GetDesktopWindow();

        [DllImport("user32.dll")]
        internal static extern bool GetWindowRect(IntPtr hWnd, out RECT rect);

        /// <summary>
        /// A DC taken here must be returned with ReleaseDC on the same window handle.
        /// </summary>
        [DllImport("user32.dll")]
        internal static extern IntPtr GetDC(IntPtr hWnd);

        [DllImport("user32.dll")]
        internal static extern int ReleaseDC(IntPtr hWnd, IntPtr hDc);
    }

    internal struct SIZE
    {
        internal int Width;
        internal int Height;
    }




    public delegate void ImageLoaded(object sender, ImageLoadedArgs e);
}
