using System;
using System.Windows.Forms;
using System.IO;
using System.Text;
using System.Globalization;
using System.Drawing;
using System.Drawing.Imaging;
using System.Threading;
using System.Xml;

namespace LorvoBex.GoogleEarthTools
{
    /// <summary>
    /// Drives a running Google Earth instance through its COM interfaces to grab the render window
    /// as a JPEG and write .prj, .jpg.aux.xml, .kmlw and world files beside it.
    /// </summary>
    class CaptureGERenderWindow
    {
        private EARTHLib.IKHInterface kh;
        private EARTHLib.IKHViewExtents khViewExtents;
        private EARTHLib.IKHViewInfo khViewInfo;
        private EARTHLib.ApplicationGE ge;

        private bool m_bValidLicense = false;
        private bool m_bLicenseIsDemo = false;
        private string m_sLicenseInfo = "";
        private double North;
        private double West;
        private double East;
        private double South;

        private double[] khNW;
        private double[] khSW;
        private double[] khNE;
        private double[] khSE;
        
        internal CaptureGERenderWindow()
        {
            kh = new EARTHLib.KHInterfaceClass();
            try
            {
                // Read once at construction so khViewInfo is set when a view exists; without a
                // globe view the call throws and the field stays null until CaptureGlobe reads it
                // again.
                khViewInfo = kh.currentView(EARTHLib.KHViewTypeEnum.KH_VSV_CORRECTED);
            }
            catch { }//silenetly catch the exception if Google Earth doesn't have a globe view
            ge = new EARTHLib.ApplicationGEClass();
        }

        /// <summary>
        /// Returns false only when the render window gives no image. An empty file name still
        /// levels the view and records the extents and corner points, but writes no files.
        /// </summary>
        internal bool CaptureGlobe(String sFileName) 
        {
            bool resultTilt = true;
            bool resultAzimuth = true;

            try
            {
                //check to see if we have a globe view
                khViewInfo = kh.currentView(EARTHLib.KHViewTypeEnum.KH_VSV_CORRECTED);
                // Tilt or azimuth beyond about 0.0001 degrees means the view is not straight down
                // and north-up, so the square pixel grid written later would not match the ground.
                if (khViewInfo.Tilt > .0001)
                    resultTilt = false;
                // Azimuth can be negative, so both signs are checked.
                if (khViewInfo.Azimuth > .0001 || khViewInfo.Azimuth < -.0001)
                    resultAzimuth = false;
            }
            catch { }//silently catch the exception if no globe view

            // If reading the view threw, both flags stay true and no leveling is attempted.
            if (!resultTilt || !resultAzimuth)
            {
                // Only the current normal view's azimuth and tilt are changed, so position and
                // range are kept.
                EARTHLib.KHViewInfo newView = kh.currentView(EARTHLib.KHViewTypeEnum.KH_VSV_NORMAL);

                newView.Azimuth = 0;
                newView.Tilt = 0;

                kh.setView(newView, EARTHLib.KHViewTypeEnum.KH_VSV_NORMAL, 5.0); //5 second transition time
                // The wait matches the 5 second transition passed to setView, so the extents and
                // corners below are read once the globe has stopped moving.
                Thread.Sleep(5000);//wait for GE to rotate the globe
            }

            khViewExtents = kh.currentViewExtents;

            North = khViewExtents.North;
            West = khViewExtents.West;
            South = khViewExtents.South;
            East = khViewExtents.East;

            // Corner points must be taken after leveling; WriteGeWorldFile and GetJpegProperties
            // read khNW, khSW and khNE, not the North, West, South and East extents.
            CaptureScreenCoords();

            if (sFileName.Length > 0)
            {

                int hwnd = ge.GetRenderHwnd();

                Bitmap GEBmp = CaptureRenderWindow(hwnd);
                // A minimized or zero-size render window gives no bitmap, so nothing is captured.
                if (GEBmp == null)
                    return false;
                // Save to disk as jpeg
                saveJpeg(sFileName, GEBmp, 100);
                // Dispose of this image
                GEBmp.Dispose();


                //write out an arcgis friendly prj File
                string directoryName = Path.GetDirectoryName(sFileName);
                // The .prj, .kmlw and world file names all derive from this image path, so GIS
                // tools pair them with the image by name.
                string justfilename = Path.GetFileNameWithoutExtension(sFileName);
                StreamWriter prjFile = new StreamWriter(directoryName + "\\" + justfilename + ".prj");
                // Plain WGS 84 geographic coordinates in degrees, matching the latitude and
                // longitude the corner points are written in.
                string projfilecontents = "GEOGCS[\"GCS_WGS_1984\",DATUM[\"D_WGS_1984\",SPHEROID[\"WGS_1984\",6378137,298.257223563]],PRIMEM[\"Greenwich\",0],UNIT[\"Degree\",0.017453292519943295]]";
                prjFile.WriteLine(projfilecontents);
                prjFile.Close();

                //write out .jpg.aux.xml file
                string xmlPath = Path.ChangeExtension(sFileName, "jpg.aux.xml");
                // ChangeExtension with "jpg.aux.xml" gives name.jpg.aux.xml whatever the original
                // extension was.
                WriteEsriProjectionFile(xmlPath);

                //write out the kml ground overlay file
                WriteGeWorldFile(sFileName);
                //write out the world file
                GetJpegProperties(sFileName);
            }
            return true;
        }
      
        /// <summary>
        /// Writes the auxiliary metadata XML holding the spatial reference and JPEG structure. The
        /// SRS text uses &amp;quot; entities because it sits inside an XML element.
        /// </summary>
        private void WriteEsriProjectionFile(string path)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append("<PAMDataset>");
            sb.Append("  <SRS>GEOGCS[&quot;GCS_WGS_1984&quot;,DATUM[&quot;WGS_1984&quot;,SPHEROID[&quot;WGS_1984&quot;,6378137.0,298.257223563]],PRIMEM[&quot;Greenwich&quot;,0.0],UNIT[&quot;Degree&quot;,0.0174532925199433]]</SRS>");
            sb.Append(@"  <Metadata domain=""IMAGE_STRUCTURE"">");
            sb.Append(@"    <MDI key=""SOURCE_COLOR_SPACE"">YCbCr</MDI>");
            sb.Append(@"    <MDI key=""INTERLEAVE"">PIXEL</MDI>");
            sb.Append(@"    <MDI key=""COMPRESSION"">JPEG</MDI>");
            sb.Append("  </Metadata>");
            sb.Append("</PAMDataset>");
            
            StreamWriter sw = new StreamWriter(path);
            sw.Write(sb.ToString());
            sw.Close();

        }
        /// <summary>
        /// Quality 100 is passed as a long, the type the Quality encoder parameter expects. If no
        /// JPEG encoder is found, nothing is written and no error is raised.
        /// </summary>
        private void saveJpeg(string path, Bitmap img, long quality)
        {
            // Encoder parameter for image quality
            EncoderParameter qualityParam =
                new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, quality);
            // Jpeg image codec
            ImageCodecInfo jpegCodec = getEncoderInfo("image/jpeg");

            if (jpegCodec == null)
                return;

            EncoderParameters encoderParams = new EncoderParameters(1);
            encoderParams.Param[0] = qualityParam;

            img.Save(path, jpegCodec, encoderParams);
        }

        /// <summary>
        /// Returns the first installed encoder whose MIME type matches exactly, or null when none
        /// does.
        /// </summary>
        private ImageCodecInfo getEncoderInfo(string mimeType)
        {
            // Get image codecs for all image formats
            ImageCodecInfo[] codecs = ImageCodecInfo.GetImageEncoders();

            // Find the correct image codec
            for (int i = 0; i < codecs.Length; i++)
                if (codecs[i].MimeType == mimeType)
                    return codecs[i];
            return null;
        }

        /// <summary>
        /// Writes a KML-style GroundOverlay with the .kmlw extension. GetBoundingBox later reads
        /// its LatLonBox back to rebuild the world file.
        /// </summary>
        private void WriteGeWorldFile(String imagePath)
        {
            //write out a kml ground overlay file
            string sPath = Path.ChangeExtension(imagePath, ".kmlw");

            string imageName = Path.GetFileName(imagePath);

            StreamWriter sw = new StreamWriter(sPath);

            StringBuilder sb = new StringBuilder();

            sb.AppendLine(@"<?xml version=""1.0"" encoding=""UTF-8""?>");
            sb.AppendLine(@"<kml>");
            sb.AppendLine(@"    <GroundOverlay>");

            sb.Append(@"        <name>");
            sb.Append(System.Security.SecurityElement.Escape(imageName));
            sb.AppendLine(@"</name>");

            sb.AppendLine(@"        <Icon>");
            sb.Append(@"            <href>");
            // The full image path is written, not just the file name, so the overlay points at the
            // image where it was saved.
            sb.Append(System.Security.SecurityElement.Escape(imagePath));
            sb.AppendLine(@"</href>");
            sb.AppendLine(@"        </Icon>");

            sb.AppendLine(@"        <LatLonBox>");

            sb.Append(@"            <north>");
            // Corner arrays hold latitude at index 0 and longitude at index 1; north and west come
            // from the NW corner, south from SW, east from NE.
            sb.Append(khNW[0].ToString());
            sb.AppendLine(@"</north>");

            sb.Append(@"            <south>");
            sb.Append(khSW[0].ToString());
            sb.AppendLine(@"</south>");

            sb.Append(@"            <east>");
            sb.Append(khNE[1].ToString());
            sb.AppendLine(@"</east>");

            sb.Append(@"            <west>");
            sb.Append(khNW[1].ToString());
            sb.AppendLine(@"</west>");

            sb.AppendLine(@"            <rotation>0</rotation>");

            sb.AppendLine(@"        </LatLonBox>");

            sb.AppendLine(@"    </GroundOverlay>");
            sb.AppendLine(@"</kml>");

            sw.Write(sb.ToString());
            sw.Close();
        }

        /// <summary>
        /// Screen coordinates are normalized from -1 to 1, with (x, y) = (-1, 1) at the top left,
        /// so each call returns the terrain point under one window corner.
        /// </summary>
        private void CaptureScreenCoords()
        {
            double max = 1.0;
            double min = -1.0;

            khNW = (double[])kh.GetPointOnTerrainFromScreenCoords(min, max);
            khSW = (double[])kh.GetPointOnTerrainFromScreenCoords(min, min);
            khNE = (double[])kh.GetPointOnTerrainFromScreenCoords(max, max);
            khSE = (double[])kh.GetPointOnTerrainFromScreenCoords(max, min);

        }

        /// <summary>
        /// Builds the six-line world file (path + "w", e.g. shot.jpgw). Each pixel step is the span
        /// divided by the pixel count, e.g. 0.5 degrees over 1000 px gives 0.0005.
        /// </summary>
        private void GetJpegProperties(String sPath)
        {
            //use English number format
            NumberFormatInfo provider = new CultureInfo("en-US", false).NumberFormat;
            // Fixed "." separator keeps world file numbers readable by GIS tools whatever the
            // user's locale.
            provider.NumberDecimalSeparator = ".";

            double xCell;//pixel size on X axis
            double yCell;//pixel size on Y axis
            double TLx;//x and y coordinate of center of upper left pixel
            double TLy;

            double xDeg;
            double yDeg;

            System.Drawing.Bitmap GEBmp = new Bitmap(sPath);

            //calculate pixel size
            xDeg = (khNW[1] - khNE[1]);//width of the image in degrees
            yDeg = (khNW[0] - khSW[0]);//height of the image in degrees
            // Sqrt of the square is the absolute value, so the west-minus-east order of xDeg does
            // not affect the sign.
            xCell = Math.Sqrt(Math.Pow((xDeg / GEBmp.Width), 2));//pixel size without sign
            yCell = Math.Sqrt(Math.Pow((yDeg / GEBmp.Height), 2));//pixel size without sign

            //calculate center coordinates of upper left cell
            TLy = khNW[0] - ((yCell / 2));
            // A world file refers to the centre of the upper-left pixel, so half a cell is added
            // to the corner. With xCell 0.0005, west -10 gives TLx -9.99975.
            TLx = khNW[1] + ((xCell / 2));
            GEBmp.Dispose();


            //create worldfile
            if (File.Exists(sPath + "w"))
                File.Delete(sPath + "w");

            FileStream OFile = File.Create(sPath + "w");

            string zeropadding = "0.0000000";

            //write world files needed parameters
            AddText(ref OFile, xCell.ToString("0.#################", provider) + Environment.NewLine);
            AddText(ref OFile, zeropadding + Environment.NewLine);
            AddText(ref OFile, zeropadding + Environment.NewLine);
            // The "-" in the format string makes the Y step negative, because image rows run
            // downward while latitude decreases.
            AddText(ref OFile, yCell.ToString("-0.#################", provider) + Environment.NewLine);
            AddText(ref OFile, ((TLx).ToString("##.#################", provider)) + Environment.NewLine);
            AddText(ref OFile, (TLy).ToString("##.#################", provider) + Environment.NewLine);

            //close file
            OFile.Close();
        }

        private void AddText(ref FileStream fs, string value)
        {
            // UTF8Encoding(true) only enables a byte order mark for GetPreamble; GetBytes never
            // emits one, so the file gets no BOM.
            byte[] info = new UTF8Encoding(true).GetBytes(value);
            fs.Write(info, 0, info.Length);
        }

        internal class BoundingBox
        {
            internal double north = 0;
            internal double south = 0;
            internal double east = 0;
            internal double west = 0;
        }

        /// <summary>
        /// Returns null and shows a message when the .kmlw file is missing. Values are parsed with
        /// the current culture, so a file written under a comma-decimal culture reads back in that
        /// culture.
        /// </summary>
        private BoundingBox GetBoundingBox(string imagePath)
        {
            BoundingBox box = new BoundingBox();

            string kmlPath = Path.ChangeExtension(imagePath, "kmlw");

            if (!File.Exists(kmlPath))
            {
                MessageBox.Show("The required file " + kmlPath + " does not exist" + Environment.NewLine + "You must capture an image with LorvoBex prior to running this tool", "Missing File");
                return null;
            }
            XmlDocument doc = new XmlDocument();

            doc.Load(kmlPath);
            string north = doc.SelectSingleNode("//kml/GroundOverlay/LatLonBox/north").InnerText;
            string south = doc.SelectSingleNode("//kml/GroundOverlay/LatLonBox/south").InnerText;
            string east = doc.SelectSingleNode("//kml/GroundOverlay/LatLonBox/east").InnerText;
            string west = doc.SelectSingleNode("//kml/GroundOverlay/LatLonBox/west").InnerText;

            box.north = double.Parse(north, System.Globalization.NumberStyles.Number);
            box.south = double.Parse(south, System.Globalization.NumberStyles.Number);
            box.east = double.Parse(east, System.Globalization.NumberStyles.Number);
            box.west = double.Parse(west, System.Globalization.NumberStyles.Number);

            return box;

        }

        /// <summary>
        /// Rebuilds the world file from the saved overlay box and the image's pixel size. The box
        /// may have been edited since capture, which is why it is not taken from the live view.
        /// </summary>
        public void ApplyNewParameters(string imagePath)
        {
            //use English number format
            NumberFormatInfo provider = new CultureInfo("en-US", false).NumberFormat;
            provider.NumberDecimalSeparator = ".";

            double xCell;//pixel size on X axis
            double yCell;//pixel size on Y axis
            double TLx;//x and y coordinate of center of upper left pixel
            double TLy;

            double xDeg;
            double yDeg;

            Bitmap GEBmp = new Bitmap(imagePath);


            
            BoundingBox box = GetBoundingBox(imagePath);
            // The bitmap is already open here, so it is disposed before the early return.
            if (box == null)
            {
                GEBmp.Dispose();
                return;
            }

            //calculate pixel size
            xDeg = (box.west - box.east);//width of the image in degrees
            yDeg = (box.north - box.south);//height of the image in degrees
            xCell = Math.Sqrt(Math.Pow((xDeg / GEBmp.Width), 2));//pixel size without sign
            yCell = Math.Sqrt(Math.Pow((yDeg / GEBmp.Height), 2));//pixel size without sign
            
            //calculate center coordinates of upper left cell
            TLy = box.north - ((yCell / 2));
            TLx = box.west + ((xCell / 2));
            
            GEBmp.Dispose();

            //create worldfile
            if (File.Exists(imagePath + "w"))
                File.Delete(imagePath + "w");

            FileStream OFile = File.Create(imagePath + "w");

            string zeropadding = "0.0000000";

            //write world files needed parameters
            AddText(ref OFile, xCell.ToString("0.##################", provider) + Environment.NewLine);
            AddText(ref OFile, zeropadding + Environment.NewLine);
            AddText(ref OFile, zeropadding + Environment.NewLine);
            AddText(ref OFile, yCell.ToString("-0.##################", provider) + Environment.NewLine);
            AddText(ref OFile, ((TLx).ToString("##.#################", provider)) + Environment.NewLine);
            AddText(ref OFile, (TLy).ToString("##.#################", provider) + Environment.NewLine);

            //close file
            OFile.Close();

            
        }

        /// <summary>
        /// Copies the window's screen rectangle from the desktop DC instead of the window itself,
        /// so anything on top of the render window is captured too.
        /// </summary>
        Bitmap CaptureRenderWindow(int hwnd)
        {
            RECT rc;

            user32.GetWindowRect((IntPtr)hwnd, out rc);

            int iWidth = rc.Right - rc.Left;
            int iHeight = rc.Bottom - rc.Top;

            IntPtr wind = user32.GetDesktopWindow();

            return CaptureRegion(wind, rc.Left, rc.Top, iWidth, iHeight);

        }

        System.Drawing.Bitmap CaptureRegion(IntPtr wndHWND, int x, int y, int width, int height)
        {
            // Get the DC for the window 
            IntPtr wndDC = user32.GetDC(wndHWND);
            // Create a compatible DC 
            IntPtr dcCompatible = gdi32.CreateCompatibleDC(wndDC);
            // Create a compatible bitmap 
            IntPtr bmpCompatible = gdi32.CreateCompatibleBitmap(wndDC,
            width, height);
            // Bitmap creation fails for a zero or negative size, e.g. a minimized window; null is
            // returned and both DCs are freed.
            if (bmpCompatible == IntPtr.Zero)
            {
                user32.ReleaseDC(wndHWND, wndDC);
                gdi32.DeleteDC(dcCompatible);
                return null;
            }
            // Select the bitmap object 
            IntPtr bmpOld = gdi32.SelectObject(dcCompatible, bmpCompatible);
            // Bit block transfer into our compatible memory DC 
            gdi32.BitBlt(dcCompatible, 0, 0, width, height, wndDC, x, y, gdi32.SRCCOPY);
            // Restore the default bitmap object  
            gdi32.SelectObject(dcCompatible, bmpOld);
            // Get a .NET image object for it 
            Bitmap img = Image.FromHbitmap(bmpCompatible);
            // Free up the Device Context objects
            user32.ReleaseDC(wndHWND, wndDC);
            // Image.FromHbitmap makes a GDI+ copy, so the GDI bitmap can be deleted while the
            // returned image stays valid.
            gdi32.DeleteDC(dcCompatible);
            gdi32.DeleteObject(bmpCompatible);
            //Return the image 
            return img;
        }    
    }
}
