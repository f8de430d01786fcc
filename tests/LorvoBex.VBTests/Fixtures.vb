Imports System.Reflection
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries

''' <summary>
''' Test data, the host stand-in with the plug-in started in it, and reading back what was written.
''' </summary>
Friend Module Fixtures
    Friend Const Geo As String = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"
    Friend Const Utm33 As String = "PROJCS[""WGS_1984_UTM_Zone_33N"",GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",15.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    Friend ReadOnly Factory As New GeometryFactory

    Friend Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "lorvobex-tests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Writes name.shp in a new folder, with a .prj when prj is not Nothing.</summary>
    Friend Function WriteShapefile(ByVal name As String, ByVal prj As String, ByVal ParamArray features() As Feature) As String
        Dim shp As String = Path.Combine(NewFolder(), name & ".shp")
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, shp, projection:=prj)
        Return shp
    End Function

    ''' <summary>A feature with attributes given as name, value pairs.</summary>
    Friend Function Feature(ByVal g As Geometry, ByVal ParamArray nameValues() As Object) As Feature
        Dim atts As New AttributesTable
        For i As Integer = 0 To nameValues.Length - 1 Step 2
            atts.Add(CStr(nameValues(i)), nameValues(i + 1))
        Next
        Return New Feature(g, atts)
    End Function

    Friend Function Pt(ByVal x As Double, ByVal y As Double) As Point
        Return Factory.CreatePoint(New Coordinate(x, y))
    End Function

    Friend Function Line(ByVal ParamArray xy() As Double) As LineString
        Return Factory.CreateLineString(Coords(xy))
    End Function

    Friend Function Ring(ByVal ParamArray xy() As Double) As LinearRing
        Return Factory.CreateLinearRing(Coords(xy))
    End Function

    Private Function Coords(ByVal xy() As Double) As Coordinate()
        Return Enumerable.Range(0, xy.Length \ 2).Select(Function(i) New Coordinate(xy(2 * i), xy(2 * i + 1))).ToArray
    End Function

    ''' <summary>The host stand-in with the plug-in started in it, as the host starts it, and the layers added.</summary>
    Friend Function StartHost(ByVal ParamArray layers() As String) As MapWindow.MainForm
        Dim host As New MapWindow.MainForm
        Dim plugin As New MapWin2KML.Shape2KML
        host.Plugins.Add(plugin)
        plugin.Initialize(host, host.Handle.ToInt32)
        For Each layer As String In layers
            host.Add(layer)
        Next
        Return host
    End Function

    Friend Sub ClickMenu(ByVal host As MapWindow.MainForm, ByVal item As String)
        Dim handled As Boolean
        host.Plugins(0).ItemClicked(item, handled)
    End Sub

    ''' <summary>Export to KML on the host's current layer: the editor that the plug-in opens.</summary>
    Friend Function OpenEditor(ByVal host As MapWindow.MainForm) As frmMapWin2KML
        ClickMenu(host, "ExportToKML")
        Return KmlEditor
    End Function

    ''' <summary>Brings the editor tab that holds the button to the front, as a user must, and clicks it.</summary>
    Friend Sub ClickOnTab(ByVal button As Button)
        Dim c As Control = button
        Do Until TypeOf c Is TabPage
            c = c.Parent
        Loop
        CType(c.Parent, TabControl).SelectedTab = CType(c, TabPage)
        button.PerformClick()
    End Sub

    Friend Function Conversion(ByVal editor As frmMapWin2KML) As kmlUtil
        Return CType(GetType(frmMapWin2KML).GetField("_currentKml", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(editor), kmlUtil)
    End Function

    Friend Function LoadKml(ByVal path As String) As XmlDocument
        Dim doc As New XmlDocument
        doc.Load(path)
        Return doc
    End Function

    Friend Function Kml(ByVal doc As XmlDocument) As XmlNamespaceManager
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("k", "http://www.opengis.net/kml/2.2")
        Return ns
    End Function
End Module
