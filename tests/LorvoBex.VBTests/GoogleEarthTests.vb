''' <summary>
''' The Google Earth tools in the host, with the Google Earth stand-in answering: Quick Map
''' Overlay, Get Image from GE, Capture current view, and images from Advanced Tools as layers.
''' </summary>
Public Class GoogleEarthTests

    Private Shared Function WorldFile(ByVal path As String) As Double()
        Return File.ReadAllLines(path).Select(Function(l) Double.Parse(l, Globalization.CultureInfo.InvariantCulture)).ToArray
    End Function

    ''' <summary>
    ''' Sets the view through a new KHInterface with the last three arguments fixed at 0, 1 and 0;
    ''' the capture-from-menu test calls setViewParams itself because it needs a non-zero fifth
    ''' argument.
    ''' </summary>
    Private Shared Sub SetView(ByVal lat As Double, ByVal lon As Double, ByVal range As Double, ByVal tilt As Double)
        Call New EARTHLib.KHInterface().setViewParams(lat, lon, range, tilt, 0, 1, 0)
    End Sub

    <Fact>
    Public Sub QuickMapOverlayOfAnEvaluationCopyOpensTheUnlockForm()
        ' The plug-in runs under whatever licence file is present, so on an evaluation copy Quick
        ' Map Overlay is expected to open the unlock form instead of exporting; Single fails if
        ' none or more than one is open.
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main")))
        Using New Answers
            ClickMenu(host, "ExportMapToKML")
            Dim unlock As frmUnlockLorvoBex = Application.OpenForms.OfType(Of frmUnlockLorvoBex).Single
            unlock.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub QuickMapOverlayWritesTheSnapshotItsWorldFileAndAGroundOverlay()
        ' Easting 500000 lies on the zone's central meridian of 15 degrees, so the lower-left
        ' corner of the 8000 by 6000 metre view below maps to longitude 15, and northing 4649776
        ' maps close to latitude 42, which the LatLonBox assertions expect.
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("wells", Utm33, Feature(Pt(500000, 4649776), "NAME", "A")))
        Dim view As New MapWinGIS.Extents
        view.SetBounds(500000, 4649776, 0, 508000, 4655776, 0)
        host.Extents = view
        Dim map As AxMapWinGIS.AxMap = CType(host.GetOCX, AxMapWinGIS.AxMap)
        Dim folder As String = NewFolder()
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' de-DE writes decimals with a comma, so the world file and KML values, parsed below with
        ' the invariant culture, only match if the export formats numbers independently of the
        ' thread culture; the culture is put back after the first export.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' One path for each of the three exports, in call order; the second and third exports are
        ' checked only through their world file extensions, .bpw for bmp and .gfw for gif.
        Using New Answers(Path.Combine(folder, "map.jpg"), Path.Combine(folder, "map.bmp"), Path.Combine(folder, "map.gif"))
            ExportMap.ExportMapToKml()
            Threading.Thread.CurrentThread.CurrentCulture = culture
            ' Pixel size is the view width over the map control width, for example 8000 / 800 = 10
            ' metres, so the top-left pixel centre checked below is 500000 + 5.
            Dim cell As Double = 8000 / map.Width
            Dim w As Double() = WorldFile(Path.Combine(folder, "map.jgw"))
            Assert.Equal(cell, w(0), 6)
            ' Y size is negative because rows run downwards, and it comes from the height alone,
            ' so pixels need not be square.
            Assert.Equal(-6000 / map.Height, w(3), 6)
            Assert.Equal(500000 + cell / 2, w(4), 4)
            Assert.Equal(4655776 - 6000 / map.Height / 2, w(5), 4)
            Dim box As XmlNode = LoadKml(Path.Combine(folder, "map.kml")).SelectSingleNode("//*[local-name()='LatLonBox']")
            Assert.Equal(15.0, Double.Parse(box("west").InnerText, Globalization.CultureInfo.InvariantCulture), 6)
            Assert.Equal(42.0, Double.Parse(box("south").InnerText, Globalization.CultureInfo.InvariantCulture), 4)
            ' OpenedFiles records what was handed to the Earth application; backslashes are
            ' swapped for slashes before comparing.
            Assert.Equal(Path.Combine(folder, "map.kml"), EARTHLib.ApplicationGE.OpenedFiles.Last.Replace("\", "/"))
            ExportMap.ExportMapToKml()
            ExportMap.ExportMapToKml()
            Assert.True(File.Exists(Path.Combine(folder, "map.bpw")))
            Assert.True(File.Exists(Path.Combine(folder, "map.gfw")))
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub GetImageFromGeLevelsTheViewAndSavesTheScreenshotWithPrjAndWorldFile()
        Dim host As MapWindow.MainForm = StartHost()
        ' A range of 11132 metres is expected to give a view 0.1 degree of latitude high at a 800
        ' by 600 capture, which the world file checks below rely on.
        SetView(42, 15, 11132, 30)
        Dim shot As String = Path.Combine(NewFolder(), "view.jpg")
        Using answers As New Answers(shot, Nothing)
            ClickMenu(host, "GetGeImage")
            Dim capture As frmImageCapture = Application.OpenForms.OfType(Of frmImageCapture).Single
            ' Clicked at once, before the form's timer has read the view.
            capture.btnCapture.PerformClick()
            ' Capturing is expected to level the view, so tilt 30 set above reads back as 0.
            Assert.Equal(0.0, New EARTHLib.KHInterface().currentView(0).Tilt)
            Assert.StartsWith("GEOGCS[""GCS_WGS_1984""", File.ReadAllText(Path.ChangeExtension(shot, "prj")))
            ' Half the height is 0.05 degree; half the width scales that by 800/600 and divides by
            ' cos 42 (about 0.743), giving about 0.0897 degree, so the x pixel size is about
            ' 0.0897 * 2 / 800.
            Dim halfWidth As Double = 0.05 * 800 / 600 / Math.Cos(42 * Math.PI / 180)
            Dim w As Double() = WorldFile(shot & "w")
            Assert.Equal(2 * halfWidth / 800, w(0), 9)
            Assert.Equal(-0.1 / 600, w(3), 9)
            Assert.Equal(15 - halfWidth + w(0) / 2, w(4), 9)
            Assert.Equal(42.05 + w(3) / 2, w(5), 9)
            Dim waited As Stopwatch = Stopwatch.StartNew
            ' Pumps messages for up to three seconds until the form's timer replaces the "MaxY"
            ' placeholder with the view's top latitude.
            Do While capture.txtMaxY.Text = "MaxY" AndAlso waited.ElapsedMilliseconds < 3000
                Application.DoEvents()
            Loop
            Assert.Equal(42.05, Double.Parse(capture.txtMaxY.Text), 6)
            ' A second press of the same button is expected to cancel instead of capturing again.
            capture.btnCapture.PerformClick()
            Assert.Equal("Capture Cancelled", capture.lblImageCoords.Text)
            capture.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub CaptureCurrentViewFromTheMenuAddsOneLevelledImageBesideItsWorldFile()
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main")))
        ' The fifth argument is 10 here; the azimuth check below expects the capture to reset it
        ' to 0.
        Call New EARTHLib.KHInterface().setViewParams(42, 15, 11132, 30, 10, 1, 0)
        ' This capture writes into the application's startup folder, not a temporary one, so the
        ' Finally block deletes the image and its world file.
        Dim shot As String = Path.Combine(Application.StartupPath, "Image0.jpg")
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            CType(host.MainMenuStrip.Items("Shape2KmlMenu"), ToolStripMenuItem).DropDownItems("CaptureCurrentView").PerformClick()
            ' The host's list box is expected to hold exactly two entries, the roads layer and the
            ' captured image.
            Assert.Equal(2, host.Controls.OfType(Of ListBox).Single.Items.Count)
            Assert.Equal(0.0, New EARTHLib.KHInterface().currentView(0).Azimuth)
            ' Only the image and its world file are expected, with no .prj beside them.
            Assert.Equal({"Image0.jpg", "Image0.jpgw"}, Directory.GetFiles(Application.StartupPath, "Image0.*").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Dim halfWidth As Double = 0.05 * 800 / 600 / Math.Cos(42 * Math.PI / 180)
            Dim w As Double() = WorldFile(shot & "w")
            Assert.Equal(2 * halfWidth / 800, w(0), 9)
            Assert.Equal(15 - halfWidth + w(0) / 2, w(4), 9)
            Assert.Equal(42.05 + w(3) / 2, w(5), 9)
            Dim image As MapWinGIS.Image = CType(host.Layers(1).GetObject, MapWinGIS.Image)
            ' The lower-left pixel centre sits 599.5 rows below the top pixel centre: 42.05 - 0.1
            ' / 600 * 599.5, about 41.95008.
            Assert.Equal(42.05 - 0.1 / 600 * 599.5, image.YllCenter, 9)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
            File.Delete(shot)
            File.Delete(shot & "w")
        End Try
        host.Close()
    End Sub

    <Fact>
    Public Sub AnImageMadeByAdvancedToolsIsAddedAsALayerAskingWhenTheProjectionDiffers()
        Dim host As MapWindow.MainForm = StartHost()
        Dim shot As String = Path.Combine(NewFolder(), "shp2e.jpg")
        ' The image only has to exist and load; its size and content are not checked.
        Using bmp As New Drawing.Bitmap(8, 6)
            bmp.Save(shot)
        End Using
        Dim plugin As MapWin2KML.Shape2KML = CType(host.Plugins(0), MapWin2KML.Shape2KML)
        Using answers As New Answers
            ' With the project in longitude and latitude, loading the image is expected to raise
            ' no question.
            host.ProjectProjection = "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs"
            plugin.LoadImageLayer(New GoogleEarthTools.MapContainer, New GoogleEarthTools.ImageLoadedArgs(shot))
            Assert.Empty(answers.Seen)
            host.ProjectProjection = Utm33
            plugin.LoadImageLayer(New GoogleEarthTools.MapContainer, New GoogleEarthTools.ImageLoadedArgs(shot))
            ' With the project switched to UTM 33N, exactly one projection message is expected.
            Assert.Single(answers.Seen, Function(s) s.StartsWith("message:The new Image Layer is in a different projection"))
        End Using
        ' Both loads add a layer, so the same file name appears twice.
        Assert.Equal({"shp2e.jpg", "shp2e.jpg"}, {host.Layers(0).ToString, host.Layers(1).ToString})
        host.Close()
    End Sub
End Class
