Imports System.Reflection

''' <summary>
''' The editor's other jobs as a user runs them in the host: GeoRSS, batch export, the attribute
''' table, the missing-projection prompt, balloon templates and defaults, icons and colours.
''' </summary>
Public Class EditorTests

    ''' <summary>
    ''' Three UTM zone 33 wells; the first, at 500000, 4649776, is read back in the export tests as
    ''' 15° E, 42° N. Names and depths differ so that searches and sorts can tell the rows apart.
    ''' </summary>
    Private Shared Function Wells() As String
        Return WriteShapefile("wells", Utm33, Feature(Pt(500000, 4649776), "NAME", "Main well", "DEPTH", 12.5), Feature(Pt(501000, 4650000), "NAME", "Spring", "DEPTH", 3.0), Feature(Pt(502000, 4650500), "NAME", "Old mine", "DEPTH", 7.0))
    End Function

    ''' <summary>
    ''' Four GeoRSS runs share one Answers queue: the first two save dialogs take feed and lineFeed,
    ''' the polygon layer opens no save dialog, and the queued Nothing cancels the fourth run's
    ''' dialog, so the KML export after it gets kml.
    ''' </summary>
    <Fact>
    Public Sub GeoRssWritesPointsAsLatLonAndLinesAndRefusesPolygonsAndACancelLeavesKmlExport()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main"), Feature(Factory.CreateMultiLineString({Line(16, 43, 16.1, 43.1), Line(17, 44, 17.1, 44.1)}), "NAME", "Loop"))
        Dim parks As String = WriteShapefile("parks", Geo, Feature(Factory.CreatePolygon(Ring(15, 42, 15, 42.1, 15.1, 42.1, 15, 42)), "NAME", "Park"))
        Dim host As MapWindow.MainForm = StartHost(Wells(), roads, parks)
        Dim feed As String = Path.Combine(NewFolder(), "wells.xml")
        Dim lineFeed As String = Path.Combine(NewFolder(), "roads.xml")
        Dim kml As String = Path.Combine(NewFolder(), "wells.kml")
        Using answers As New Answers(feed, lineFeed, Nothing, kml)
            host.CurrentLayer = 0
            Dim editor As frmMapWin2KML = OpenEditor(host)
            editor.cboFeatureName.Text = "NAME"
            editor.chkOrderByFeatureName.Checked = True
            ' Checking the second attribute node and the two RSS options is what produces the
            ' DEPTH element and the DEPTH row in the description asserted below.
            editor.tvAttributes.Nodes(1).Checked = True
            editor.chkRssExportAttributes.Checked = True
            editor.chkRssExportDescription.Checked = True
            editor.btnGeoRss.PerformClick()
            Dim doc As XmlDocument = LoadKml(feed)
            Dim ns As New XmlNamespaceManager(doc.NameTable)
            ns.AddNamespace("georss", "http://www.georss.org/georss")
            ' The shp prefix is bound to whatever URI the feed itself declares, so the XPath does
            ' not depend on it.
            ns.AddNamespace("shp", doc.DocumentElement.GetAttribute("xmlns:shp"))
            ' The point text is split on a comma, and its first value is the latitude: 42 comes
            ' before 15.
            Dim point As String() = doc.SelectSingleNode("//item[title='Main well']/georss:point", ns).InnerText.Split(","c)
            Assert.Equal(42.0, Double.Parse(point(0), Globalization.CultureInfo.InvariantCulture), 4)
            Assert.Equal(15.0, Double.Parse(point(1), Globalization.CultureInfo.InvariantCulture), 6)
            Assert.Equal("12.5", doc.SelectSingleNode("//item[title='Main well']/shp:DEPTH", ns).InnerText)
            Assert.Contains("DEPTH:</td><td>12.5", doc.SelectSingleNode("//item[title='Main well']/description").InnerText)
            editor.Close()

            host.CurrentLayer = 1
            editor = OpenEditor(host)
            editor.cboFeatureName.Text = "NAME"
            editor.chkOrderByFeatureName.Checked = True
            editor.btnGeoRss.PerformClick()
            Dim lines As XmlDocument = LoadKml(lineFeed)
            ' For a line the vertices keep their x,y order, "15,42 15.1,42.1", with a space
            ' between vertices.
            Assert.Equal("15,42 15.1,42.1", lines.SelectSingleNode("//item[title='Main']/*[local-name()='line']").InnerText.Trim)
            ' The two-part "Loop" is checked only for holding both parts' first vertices, not for
            ' how the parts are joined.
            Dim parts As String = lines.SelectSingleNode("//item[title='Loop']/*[local-name()='line']").InnerText
            Assert.Contains("16,43", parts)
            Assert.Contains("17,44", parts)
            KmlEditor.Close()

            host.CurrentLayer = 2
            OpenEditor(host).btnGeoRss.PerformClick()
            ' The polygon layer is refused with a message box instead of a save dialog.
            Assert.Contains("message:GeoRSS currently only works with simple point and polyline shapefiles.", answers.Seen)
            ' Only the two save dialogs appear so far, which shows the refusal asked for no file.
            Assert.Equal(2, answers.Seen.Where(Function(s) s.StartsWith("DialogForm")).Count)
            KmlEditor.Close()

            host.CurrentLayer = 0
            editor = OpenEditor(host)
            ' This save dialog takes the queued Nothing and is cancelled; the export that follows
            ' must still prompt, take kml and write all three placemarks.
            editor.btnGeoRss.PerformClick()
            editor.ToolStripButton1.PerformClick()
            Assert.Equal(3, LoadKml(kml).SelectNodes("//*[local-name()='Placemark']").Count)
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub BatchExportWritesOneKmlPerShapefileAndAddsEachAsALayer()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main"))
        Dim rivers As String = WriteShapefile("rivers", Geo, Feature(Line(16, 43, 16.1, 43.1), "NAME", "Big"), Feature(Line(16, 44, 16.1, 44.1), "NAME", "Small"))
        Dim host As MapWindow.MainForm = StartHost(WriteShapefile("trails", Geo, Feature(Line(17, 45, 17.1, 45.1), "NAME", "Ridge")))
        Dim folder As String = NewFolder()
        ' The one queued string holds both paths in quotes, the way a multi-select file dialog
        ' accepts several files.
        Using answers As New Answers($"""{roads}"" ""{rivers}""")
            answers.Folder = folder
            ' frmBatch is answered by adding files, which consumes the queued string, and then
            ' pressing OK; the folder browser is answered with folder.
            answers.Custom(GetType(frmBatch)) = Sub(f)
                                                    CType(f, frmBatch).btnAdd.PerformClick()
                                                    CType(f, frmBatch).btnOK.PerformClick()
                                                End Sub
            OpenEditor(host).btnExportDirectory.PerformClick()
            ' One KML per shapefile: the layer already loaded plus the two added ones, sorted here
            ' by name.
            Assert.Equal({"rivers.kml", "roads.kml", "trails.kml"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
            Assert.Equal(2, LoadKml(Path.Combine(folder, "rivers.kml")).SelectNodes("//*[local-name()='Placemark']").Count)
            ' Host layers end up as trails, then roads, then rivers: the loaded layer first, then
            ' the added files in the order they were typed.
            Assert.Equal({"trails.shp", "roads.shp", "rivers.shp"}, Enumerable.Range(0, 3).Select(Function(h) host.Layers(h).ToString).ToArray)
            KmlEditor.Close()
            host.Close()

            ' Second run on a layer with no projection. The projection dialog is closed without
            ' OK, and the frmBatch handler records any exception from btnOK so the assert below
            ' can show that none escaped.
            host = StartHost(WriteShapefile("lost", Nothing, Feature(Line(17, 45, 17.1, 45.1), "NAME", "Ridge")))
            answers.Folder = NewFolder()
            answers.Custom(GetType(frmBatch)) = Sub(f)
                                                    Try
                                                        CType(f, frmBatch).btnOK.PerformClick()
                                                    Catch ex As Exception
                                                        answers.Seen.Add("error:" & ex.Message)
                                                    End Try
                                                End Sub
            answers.Custom(GetType(frmProjectionDialog)) = Sub(f) f.Close()
            OpenEditor(host).btnExportDirectory.PerformClick()
            ' Without a projection nothing is written to the folder.
            Assert.Empty(Directory.GetFiles(answers.Folder))
            Assert.DoesNotContain(answers.Seen, Function(s) s.StartsWith("error:"))
            KmlEditor.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub AttributeTableSearchesSelectsSortsZoomsAndClearsCells()
        Dim host As MapWindow.MainForm = StartHost(Wells())
        ' An Answers with no files, so any file dialog would be cancelled.
        Using New Answers
            Dim editor As frmMapWin2KML = OpenEditor(host)
            ClickOnTab(editor.btnLoadTable)
            Dim table As DataTable = CType(editor.DataGrid1.DataSource, DataTable)
            Assert.Equal(3, table.Rows.Count)

            ' The search ignores case, as the result shows: "MAIN" matches only "Main well".
            editor.txtQueryString.Text = "MAIN"
            ClickOnTab(editor.btnSearch)
            Assert.Equal({0}, Enumerable.Range(0, host.NumSelected).Select(Function(i) host.SelectedShapes(i).ShapeIndex).ToArray)
            ' "e" matches "Main well" and "Old mine" but not "Spring"; the DEPTH values 12.5, 3
            ' and 7 hold no "e", so rows 0 and 2 are selected.
            editor.txtQueryString.Text = "e"
            ClickOnTab(editor.btnSearch)
            Assert.Equal({0, 2}, Enumerable.Range(0, host.NumSelected).Select(Function(i) host.SelectedShapes(i).ShapeIndex).ToArray)

            ' btnShowSelected toggles: the first click binds a two-row table of the selection and
            ' relabels the button "Show All", the next rebinds the same original table and
            ' reselects rows 0 and 2. The last two clicks repeat the cycle so that the full table
            ' is bound again for the sorts.
            ClickOnTab(editor.btnShowSelected)
            Assert.Equal(2, CType(editor.DataGrid1.DataSource, DataTable).Rows.Count)
            Assert.Equal("Show All", editor.btnShowSelected.Text)
            ClickOnTab(editor.btnShowSelected)
            Assert.Same(table, editor.DataGrid1.DataSource)
            Assert.Equal({True, False, True}, {0, 1, 2}.Select(Function(r) editor.DataGrid1.IsSelected(r)))
            ClickOnTab(editor.btnShowSelected)
            Assert.Equal(2, CType(editor.DataGrid1.DataSource, DataTable).Rows.Count)
            ClickOnTab(editor.btnShowSelected)

            ' Column 1 is NAME, which the sorts below order by; sorting goes through
            ' table.DefaultView, so the rows of the table itself stay where they are.
            Conversion(editor).gb_selected_column = 1
            editor.SortAscending.PerformClick()
            Assert.Equal({"Main well", "Old mine", "Spring"}, table.DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("NAME"))).ToArray)
            editor.SortDescending.PerformClick()
            Assert.Equal({"Spring", "Old mine", "Main well"}, table.DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("NAME"))).ToArray)

            ' Zooming pads the selection's extents by 5% of each span: x spans 2000 m, giving 100
            ' m on each side, and y spans 4650500 − 4649776 = 724 m, giving 36.2 m.
            ClickOnTab(editor.btnZoomToSelected)
            Dim view As EARTHLib.KHViewInfo = New EARTHLib.KHInterface().currentView(0)
            Assert.Equal(15.012, view.Longitude, 3)
            Assert.Equal(42.003, view.Latitude, 3)
            Assert.Equal(2271.5, view.Range, 1.0)
            Assert.Equal(500000 - 100, host.Extents.xMin, 1.0)
            Assert.Equal(502000 + 100, host.Extents.xMax, 1.0)
            Assert.Equal(4649776 - 36.2, host.Extents.yMin, 1.0)
            Assert.Equal(4650500 + 36.2, host.Extents.yMax, 1.0)

            ' Cell at row 0, column 1. The key handler is private, so it is invoked by reflection
            ' with a null sender and Delete, which clears the cell to DBNull.
            editor.DataGrid1.CurrentCell = New DataGridCell(0, 1)
            GetType(frmMapWin2KML).GetMethod("DataGridCell_KeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(editor, {Nothing, New KeyEventArgs(Keys.Delete)})
            Assert.Equal(DBNull.Value, editor.DataGrid1.Item(0, 1))
            editor.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub MissingProjectionIsAskedForAndUsedForTheExport()
        ' Written without a projection, unlike the wells layer added next to it.
        Dim lost As String = WriteShapefile("lost", Nothing, Feature(Pt(500000, 4649776), "NAME", "A"))
        Dim host As MapWindow.MainForm = StartHost(lost, Wells())
        Dim out As String = Path.Combine(NewFolder(), "lost.kml")
        Using answers As New Answers(out)
            ' The message box is answered with its first button, which leads on to this dialog;
            ' here the proj4 text is typed and OK is pressed.
            answers.Custom(GetType(frmProjectionDialog)) = Sub(f)
                                                               CType(f, frmProjectionDialog).txtProjection.Text = "+proj=utm +zone=33 +ellps=WGS84 +datum=WGS84 +units=m +no_defs"
                                                               CType(f, frmProjectionDialog).btnOK.PerformClick()
                                                           End Sub
            host.CurrentLayer = 0
            Dim editor As frmMapWin2KML = OpenEditor(host)
            Assert.Contains("message:There is no projection associated with this data." & vbCr & "Would you like to set the projection?", answers.Seen)
            ' The typed proj4 text is copied into the editor and used by the export, which puts
            ' the point at longitude 15.
            Assert.Equal("+proj=utm +zone=33 +ellps=WGS84 +datum=WGS84 +units=m +no_defs", editor.txtProjection.Text)
            editor.ToolStripButton1.PerformClick()
            Dim lonLat As String() = LoadKml(out).SelectSingleNode("//*[local-name()='coordinates']").InnerText.Split(","c)
            Assert.Equal(15.0, Double.Parse(lonLat(0), Globalization.CultureInfo.InvariantCulture), 6)

            ' Cleared so that only messages raised by opening the projected layer are checked.
            answers.Seen.Clear()
            host.CurrentLayer = 1
            OpenEditor(host).Close()
            Assert.DoesNotContain(answers.Seen, Function(s) s.Contains("no projection"))
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub BalloonTemplateAndOrganisationDefaultsGoIntoTheKmlAndAreSavedAndReset()
        Dim host As MapWindow.MainForm = StartHost(Wells())
        Dim out As String = Path.Combine(NewFolder(), "wells.kml")
        ' The settings file sits beside the program's assembly; the last assert reads it after the
        ' editor has been closed.
        Dim settings As String = GetType(frmMapWin2KML).Assembly.Location.Replace("LorvoBex.dll", "lorvobex.xml")
        Using New Answers(out)
            Dim editor As frmMapWin2KML = OpenEditor(host)
            Assert.Equal({"default", "organization"}, editor.lstTemplates.Items.Cast(Of String).ToArray)
            Assert.Equal("default", editor.lblSelectedTemplate.Text)
            editor.txtOrganization.Text = "Acme Surveys"
            ' Save persists the typed organization, so the next editor opens with it.
            ClickOnTab(editor.btnSave)
            editor.Close()

            editor = OpenEditor(host)
            Assert.Equal("Acme Surveys", editor.txtOrganization.Text)
            ' Picking the organization template puts the saved organization and an image element
            ' into the BalloonStyle text.
            editor.lstTemplates.SelectedItem = "organization"
            editor.ToolStripButton1.PerformClick()
            Dim text As String = LoadKml(out).SelectSingleNode("//*[local-name()='BalloonStyle']/*[local-name()='text']").InnerText
            Assert.Contains("Acme Surveys</a>", text)
            Assert.Contains("<img src=""http://lorvobex.example/Documents/shp2e3.gif""/>", text)

            editor = OpenEditor(host)
            ' Reset brings back the default organization, and the final assert shows the settings
            ' file holds it as well, so later tests start from the default.
            ClickOnTab(editor.btnReset)
            Assert.Equal("LorvoBex", editor.txtOrganization.Text)
            editor.Close()
        End Using
        Assert.Equal("LorvoBex", LoadKml(settings).SelectSingleNode("//Data[@name='organization']/value").InnerText)
        host.Close()
    End Sub

    <Fact>
    Public Sub PickedIconAndColoursBecomeTheStyle()
        Dim host As MapWindow.MainForm = StartHost(Wells())
        Dim out As String = Path.Combine(NewFolder(), "wells.kml")
        Using answers As New Answers(out)
            Dim editor As frmMapWin2KML = OpenEditor(host)
            Dim icons As String = Path.Combine(Path.GetDirectoryName(GetType(frmMapWin2KML).Assembly.Location), "GEIcons", "pushpin")
            ' The private m_oNamedImage is set by reflection to the pushpin folder beside the
            ' assembly, so btnPointGraphic opens a viewer that lists that folder.
            GetType(frmMapWin2KML).GetField("m_oNamedImage", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(editor, New Shp2EIconManager.BitmapViewer.NamedImage("ylw-pushpin.png", icons, "http://maps.google.com/mapfiles/kml/pushpin", Shp2EIconManager.PictureSelectedEventArgs.iconType.Image))
            ClickOnTab(editor.btnPointGraphic)
            Dim viewer As Shp2EIconManager.BitmapViewerHost = Application.OpenForms.OfType(Of Shp2EIconManager.BitmapViewerHost).Single
            ' The viewer's only top-level control is its icon panel; clicking the red pushpin
            ' raises PictureUpdated and closes the viewer.
            viewer.Controls(0).Controls.OfType(Of Button).Single(Function(b) b.Name = "red-pushpin.png").PerformClick()
            ' The first pick takes PickColor (255, 128, 0) with OK; the second finds Color.Empty,
            ' which Answers turns into Cancel, so the orange label colour is kept.
            ClickOnTab(editor.btnLabelColor)
            answers.PickColor = Drawing.Color.Empty
            ClickOnTab(editor.btnLabelColor)
            editor.ToolStripButton1.PerformClick()
            Dim doc As XmlDocument = LoadKml(out)
            ' The href is the image's web folder, then "/", then the picked file name.
            Assert.Equal("http://maps.google.com/mapfiles/kml/pushpin/red-pushpin.png", doc.SelectSingleNode("//*[local-name()='IconStyle']/*[local-name()='Icon']/*[local-name()='href']").InnerText)
            ' KML writes colours as alpha, blue, green, red: opaque (255, 128, 0) becomes FF, 00,
            ' 80, FF.
            Assert.Equal("FF0080FF", doc.SelectSingleNode("//*[local-name()='LabelStyle']/*[local-name()='color']").InnerText)
        End Using
        host.Close()
    End Sub
End Class
