// Stand-in for EARTHLib, Google Earth's COM API (Google Earth is a whole program and is not rebuilt here).
// One shared view: its extents and the terrain points under the window corners follow from its position and range;
// SaveScreenShot writes a blank JPEG of the render-window size (Windows-style paths taken, as Google Earth took them); the files it is asked to open are recorded and printed.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;

namespace EARTHLib
{
    public enum KHViewTypeEnum { KH_VSV_CORRECTED = 0, KH_VSV_NORMAL = 1 }
    public enum KHAltitudeModeEnum { khAltitudeModeClampToGround = 1, khAltitudeModeGroundRelative = 2 }

    public interface IKHViewInfo { double Latitude { get; set; } double Longitude { get; set; } double Range { get; set; } double Tilt { get; set; } double Azimuth { get; set; } }
    public class KHViewInfo : IKHViewInfo
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public double Range { get; set; } = 10000;
        public double Tilt { get; set; }
        public double Azimuth { get; set; }
    }
    public class KHViewInfoClass : KHViewInfo { }

    public interface IKHViewExtents { double North { get; } double South { get; } double East { get; } double West { get; } }
    public class KHViewExtents : IKHViewExtents
    {
        public double North { get; internal set; }
        public double South { get; internal set; }
        public double East { get; internal set; }
        public double West { get; internal set; }
    }

    public interface IKHInterface
    {
        KHViewInfo currentView(KHViewTypeEnum terrain);
        void setView(KHViewInfo view, KHViewTypeEnum terrain, double speed);
        KHViewExtents currentViewExtents { get; }
        double[] GetPointOnTerrainFromScreenCoords(double screenX, double screenY);
        void SaveScreenShot(string fileName, int quality);
        void SetRenderWindowSize(int width, int height);
        void setViewParams(double lat, double lon, double range, double tilt, double azimuth, int altitudeMode, double speed);
        void OpenFile(string fileName);
    }

    public class KHInterface : IKHInterface
    {
        internal static readonly KHViewInfo View = new KHViewInfo();
        internal static int Width = 800, Height = 600;

        public KHViewInfo currentView(KHViewTypeEnum terrain) =>
            new KHViewInfoClass { Latitude = View.Latitude, Longitude = View.Longitude, Range = View.Range, Tilt = View.Tilt, Azimuth = View.Azimuth };

        public void setView(KHViewInfo view, KHViewTypeEnum terrain, double speed) =>
            setViewParams(view.Latitude, view.Longitude, view.Range, view.Tilt, view.Azimuth, 0, speed);

        public void setViewParams(double lat, double lon, double range, double tilt, double azimuth, int altitudeMode, double speed)
        {
            View.Latitude = lat; View.Longitude = lon; View.Range = range; View.Tilt = tilt; View.Azimuth = azimuth;
        }

        /// <summary>The ground seen spans the range north to south, and east to west in the window's aspect.</summary>
        private static double HalfHeight => View.Range / 111320.0 / 2;
        private static double HalfWidth => HalfHeight * Width / Height / Math.Cos(View.Latitude * Math.PI / 180);

        public KHViewExtents currentViewExtents => new KHViewExtents
        {
            North = View.Latitude + HalfHeight, South = View.Latitude - HalfHeight,
            East = View.Longitude + HalfWidth, West = View.Longitude - HalfWidth
        };

        /// <summary>Screen coordinates run from -1 to 1, (-1, 1) at the upper left; gives latitude, longitude, altitude.</summary>
        public double[] GetPointOnTerrainFromScreenCoords(double screenX, double screenY) =>
            new[] { View.Latitude + screenY * HalfHeight, View.Longitude + screenX * HalfWidth, 0.0 };

        public void SaveScreenShot(string fileName, int quality)
        {
            using (var bmp = new Bitmap(Width, Height))
            {
                using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
                bmp.Save(MapWinGIS.Image.LocalPath(fileName), ImageFormat.Jpeg);
            }
        }

        public void SetRenderWindowSize(int width, int height) { Width = width; Height = height; }

        public void OpenFile(string fileName) => ApplicationGE.Record(fileName);
    }
    public class KHInterfaceClass : KHInterface { }

    public class ApplicationGE
    {
        public static readonly List<string> OpenedFiles = new List<string>();

        public void OpenKmlFile(string fileName, int suppressMessages) => Record(fileName);

        internal static void Record(string fileName)
        {
            OpenedFiles.Add(fileName);
            Console.WriteLine("Google Earth stand-in opened " + fileName);
        }

        public int GetRenderHwnd() => 0;
    }
    public class ApplicationGEClass : ApplicationGE { }
}
