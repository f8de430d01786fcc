/*
 * Saves a window's on-screen area to an image file: GetWindowRect gives its rectangle and
 * CopyFromScreen copies those pixels into a bitmap of the same size.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using LorvoBex.GoogleEarthTools;

namespace LorvoBex.ScreenShot
{
    /// <summary>
    /// Saves what a window shows on screen to an image file.
    /// </summary>
    public class ScreenCapture
    {
        public void CaptureWindowToFile(int handle, string filename, ImageFormat format)
        {
            RECT rc;
            user32.GetWindowRect((IntPtr)handle, out rc);
            using (Bitmap bmp = new Bitmap(rc.Right - rc.Left, rc.Bottom - rc.Top))
            {
                // Screen pixels are copied, so any window lying over this one shows in the image.
                using (Graphics g = Graphics.FromImage(bmp))
                    g.CopyFromScreen(rc.Left, rc.Top, 0, 0, bmp.Size);
                bmp.Save(filename, format);
            }
        }
    }
}
