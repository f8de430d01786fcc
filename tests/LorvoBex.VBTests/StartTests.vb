''' <summary>
''' The plug-in started by the host stand-in: its menu, the evaluation licence it writes, and the
''' editor that Export to KML opens.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub HostStartsPluginWithItsMenuAndAnEvaluationLicence()
        Dim host As MapWindow.MainForm = StartHost()
        Dim menu As ToolStripMenuItem = CType(host.MainMenuStrip.Items("Shape2KmlMenu"), ToolStripMenuItem)
        ' Only ToolStripMenuItem entries are kept, so separators or other item kinds never appear
        ' in the compared list, which must match in order.
        Dim items As String() = menu.DropDownItems.OfType(Of ToolStripMenuItem).Select(Function(i) i.Text).ToArray
        Assert.Equal("LorvoBex", menu.Text)
        Assert.Equal({"Export to KML", "Quick Map Overlay", "Get Image from GE", "Capture Current View", "Help", "About", "Register LorvoBex"}, items)
        ' The licence file sits beside the plug-in assembly, and its path is formed by replacing
        ' LorvoBex.dll in the assembly location with lorvobex.dat, so this only works while the
        ' assembly keeps that file name.
        Dim dat As String = GetType(frmMapWin2KML).Assembly.Location.Replace("LorvoBex.dll", "lorvobex.dat")
        ' Reading the file back and finding Evaluation shows that starting the plug-in alone wrote
        ' an evaluation licence.
        Assert.Equal(EncyptedLicense.LorvoBexLicense.Evaluation, New EncyptedLicense(dat, True).LicenseVersion)
        host.Close()
    End Sub

    <Fact>
    Public Sub ExportToKmlWithoutAShapefileShowsItsMessage()
        Dim host As MapWindow.MainForm = StartHost()
        Using answers As New Answers
            ClickMenu(host, "ExportToKML")
            ' The expected entry is the message text prefixed with "message:" in what Answers
            ' recorded.
            Assert.Contains("message:You must load a shapefile into MapWindow and select it in the Table of Contents to use LorvoBex", answers.Seen)
        End Using
        ' KmlEditor staying Nothing shows the missing shapefile stopped the editor from opening.
        Assert.Null(KmlEditor)
        host.Close()
    End Sub

    <Fact>
    Public Sub EditorIsFilledFromThePointLineAndPolygonLayer()
        ' The wells layer uses Utm33 while roads and parks use Geo, so the projection check covers
        ' more than one coordinate system.
        Dim points As String = WriteShapefile("wells", Utm33, Feature(Pt(500000, 4649776), "NAME", "A", "DEPTH", 1.5))
        Dim lines As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main", "LANES", 2))
        ' The ring repeats its first corner (15, 42) at the end to close the polygon.
        Dim polygons As String = WriteShapefile("parks", Geo, Feature(Factory.CreatePolygon(Ring(15, 42, 15, 42.1, 15.1, 42.1, 15, 42)), "KIND", "green"))
        Dim host As MapWindow.MainForm = StartHost(points, lines, polygons)
        Using New Answers
            ' Indexes 0, 1 and 2 follow the order the files were passed to StartHost: points,
            ' lines, polygons.
            For Each layer As Integer In {0, 1, 2}
                host.CurrentLayer = layer
                Dim editor As frmMapWin2KML = OpenEditor(host)
                Dim sf As MapWinGIS.Shapefile = CType(host.Layers(layer).GetObject, MapWinGIS.Shapefile)
                Assert.Equal(IO.Path.GetFileNameWithoutExtension(sf.Filename), editor.txtKmlLayerName.Text)
                Assert.Equal(sf.Projection, editor.txtProjection.Text)
                Assert.Equal("100", editor.txtOpacity.Text)
                Dim fields As String() = Enumerable.Range(0, sf.NumFields).Select(Function(i) sf.Field(i).Name).ToArray
                Assert.Equal(fields, editor.tvAttributes.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
                ' The feature-name list puts an empty entry before the fields, for wells "",
                ' "NAME", "DEPTH".
                Assert.Equal({""}.Concat(fields).ToArray, editor.cboFeatureName.Items.Cast(Of String).ToArray)
                ' Only layer 0 gives the shape type "Point", and only the polygon layer enables
                ' the centroid option.
                Assert.Equal(layer = 0, Conversion(editor).m_sShapeType = "Point")
                Assert.Equal(layer = 2, editor.chkCreateCentroid.Enabled)
                editor.Close()
            Next
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub SelectingALayerThatIsNoShapefileClosesTheEditor()
        Dim points As String = WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "A"))
        Dim image As String = Path.Combine(NewFolder(), "photo.png")
        Using bmp As New Drawing.Bitmap(4, 4)
            bmp.Save(image)
        End Using
        Dim host As MapWindow.MainForm = StartHost(points, image)
        Using New Answers
            host.CurrentLayer = 0
            Assert.NotNull(OpenEditor(host))
            ' Layer 1 is the PNG, so selecting it should close the open editor.
            host.Plugins(0).LayerSelected(1)
            Assert.Null(KmlEditor)
        End Using
        host.Close()
    End Sub
End Class
