/*
 * Tests CaptureGERenderWindow against the EARTHLib view object and the file system. One test
 * levels a tilted view through CaptureGlobe, then checks the .aux.xml, .kmlw and world file
 * written for a saved bitmap. The other rebuilds a world file from a hand-written .kmlw and checks
 * the dialog raised when the .kmlw is missing.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using LorvoBex.GoogleEarthTools;
using Xunit;

public class CaptureGERenderWindowTests
{
    // The pixel grab calls user32 and gdi32, which do not exist here; the steps after it are run as CaptureGlobe runs them.
    private static void Run(CaptureGERenderWindow capture, string step, string path) =>
        typeof(CaptureGERenderWindow).GetMethod(step, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(capture, new object[] { path });

    /// <summary>
    /// Each line of an ESRI world file holds one number, in this order: x pixel size, two rotation
    /// terms, negative y pixel size, then x and y of the top-left pixel's centre.
    /// </summary>
    private static double[] WorldFile(string path) =>
        File.ReadAllLines(path).Select(l => double.Parse(l, CultureInfo.InvariantCulture)).ToArray();

    /// <summary>
    /// A fresh random folder for each test keeps the two tests' shot.jpg files apart.
    /// </summary>
    private static string Folder() => Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

    [Fact]
    public void CaptureLevelsTheViewAndWritesAuxKmlwAndWorldFileFromTheCorners()
    {
        // Sets a view that is not level, so the asserts after CaptureGlobe show that it reset tilt
        // and azimuth to zero.
        new EARTHLib.KHInterface().setViewParams(42, 15, 11132, 30, 10, 1, 0);
        var capture = new CaptureGERenderWindow();
        Assert.True(capture.CaptureGlobe(""));
        Assert.Equal(0, new EARTHLib.KHInterface().currentView(0).Tilt);
        Assert.Equal(0, new EARTHLib.KHInterface().currentView(0).Azimuth);

        string image = Path.Combine(Folder(), "shot.jpg");
        using (var bmp = new Bitmap(800, 600)) bmp.Save(image);
        Run(capture, "WriteEsriProjectionFile", Path.ChangeExtension(image, "jpg.aux.xml"));
        Run(capture, "WriteGeWorldFile", image);
        Run(capture, "GetJpegProperties", image);

        Assert.Contains("GCS_WGS_1984", File.ReadAllText(image + ".aux.xml"));
        var box = new XmlDocument();
        box.Load(Path.ChangeExtension(image, "kmlw"));
        double north = double.Parse(box.SelectSingleNode("//north").InnerText, CultureInfo.InvariantCulture);
        double west = double.Parse(box.SelectSingleNode("//west").InnerText, CultureInfo.InvariantCulture);
        double east = double.Parse(box.SelectSingleNode("//east").InnerText, CultureInfo.InvariantCulture);
        Assert.Equal(42.05, north, 9);
        var w = WorldFile(image + "w");
        Assert.Equal((east - west) / 800, w[0], 9);
        // A y size of -0.1/600 means the box spans 0.1 degrees of latitude over 600 rows, so with
        // north at 42.05 the south edge is 41.95.
        Assert.Equal(-0.1 / 600, w[3], 9);
        // The half-pixel offsets are there because a world file places the centre of the top-left
        // pixel, not the corner of the box.
        Assert.Equal(west + w[0] / 2, w[4], 9);
        Assert.Equal(north + w[3] / 2, w[5], 9);
    }

    [Fact]
    public void WorldFileIsRebuiltFromAnEditedKmlwAndAMissingOneIsReported()
    {
        string image = Path.Combine(Folder(), "shot.jpg");
        using (var bmp = new Bitmap(400, 200)) bmp.Save(image);
        File.WriteAllText(Path.ChangeExtension(image, "kmlw"), "<kml><GroundOverlay><LatLonBox><north>11</north><south>10</south><east>22</east><west>20</west></LatLonBox></GroundOverlay></kml>");
        var capture = new CaptureGERenderWindow();
        capture.ApplyNewParameters(image);
        // Traced: (22-20)/400 = 0.005 and -(11-10)/200 = -0.005; the origin is 20 + 0.005/2 =
        // 20.0025 and 11 - 0.005/2 = 10.9975.
        Assert.Equal(new[] { 0.005, 0, 0, -0.005, 20.0025, 10.9975 }, WorldFile(image + "w"));

        File.Delete(Path.ChangeExtension(image, "kmlw"));
        File.Delete(image + "w");
        string message = null;
        // The dialog blocks ApplyNewParameters, so a Forms timer ticking inside the dialog's
        // message loop finds the open form by type name, keeps its caption and clicks its first
        // button so the call can return.
        var timer = new Timer { Interval = 50 };
        timer.Tick += (s, e) =>
        {
            var box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
            if (box == null) return;
            timer.Stop();
            message = box.Text;
            box.BeginInvoke(new Action(() => box.Controls.OfType<Button>().First().PerformClick()));
        };
        timer.Start();
        capture.ApplyNewParameters(image);
        Assert.Equal("Missing File", message);
        Assert.False(File.Exists(image + "w"));
    }
}
