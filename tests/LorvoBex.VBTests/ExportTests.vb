Imports NetTopologySuite.Geometries

''' <summary>
''' Export to KML from the editor as a user runs it in the host: Save As, Save and Load, Network
''' Link, selected and current-view features; the KML is read back.
''' </summary>
Public Class ExportTests

    ''' <summary>
    ''' Opens a fresh editor, runs setup, then clicks. The output path is read with Peek before the
    ''' click because the save dialog opened by that click dequeues it; at least one file must be
    ''' queued, or Peek throws InvalidOperationException.
    ''' </summary>
    Private Shared Function Export(ByVal host As MapWindow.MainForm, ByVal setup As Action(Of frmMapWin2KML), ByVal click As Action(Of frmMapWin2KML), ByVal answers As Answers) As XmlDocument
        Dim editor As frmMapWin2KML = OpenEditor(host)
        setup(editor)
        Dim out As String = answers.Files.Peek
        click(editor)
        Return LoadKml(out)
    End Function

    ''' <summary>
    ''' Splits the trimmed coordinate text on spaces into tuples and each tuple on commas, parsing
    ''' with the invariant culture: "15,42,30.48 15.1,42.1,30.48" gives {15, 42, 30.48} and {15.1,
    ''' 42.1, 30.48}.
    ''' </summary>
    Private Shared Function Coordinates(ByVal node As XmlNode) As Double()()
        Return node.InnerText.Trim.Split(" "c).Select(Function(t) t.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray).ToArray
    End Function

    <Fact>
    Public Sub SaveAsWritesReprojectedPointPlacemarksWithNamesBalloonsAndStyles()
        ' Two UTM zone 33 wells; after reprojection the first must come out at 15° E, 42° N.
        Dim wells As String = WriteShapefile("wells", Utm33, Feature(Pt(500000, 4649776), "NAME", "North", "DEPTH", 12.5), Feature(Pt(501000, 4650000), "NAME", "South", "DEPTH", 3.0))
        Dim host As MapWindow.MainForm = StartHost(wells)
        Dim out As String = Path.Combine(NewFolder(), "wells.kml")
        Using answers As New Answers(out)
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ed.cboFeatureName.Text = "NAME"
                                                      ed.cboSnippet.Text = "DEPTH"
                                                      ' Checking the second attribute node is what puts
                                                      ' the DEPTH row into each balloon.
                                                      ed.tvAttributes.Nodes(1).Checked = True
                                                  End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
            Dim ns As XmlNamespaceManager = Kml(doc)
            Dim marks As XmlNodeList = doc.SelectNodes("//k:Document/k:Placemark", ns)
            Assert.Equal({"North", "South"}, marks.Cast(Of XmlNode).Select(Function(p) p.SelectSingleNode("k:name", ns).InnerText).ToArray)
            ' The snippet field DEPTH gives the Snippet text "12.5".
            Assert.Equal("12.5", marks(0).SelectSingleNode("k:Snippet", ns).InnerText)
            Assert.Contains("DEPTH:</td><td>12.5", marks(0).SelectSingleNode("k:description", ns).InnerText)
            Dim lonLat As Double() = Coordinates(marks(0).SelectSingleNode("k:Point/k:coordinates", ns))(0)
            Assert.Equal(15.0, lonLat(0), 6)
            Assert.Equal(42.0, lonLat(1), 4)
            ' styleUrl holds "#" followed by the style id; once trimmed, it selects the Style the
            ' placemark uses, whose default icon is the yellow pushpin.
            Dim styleId As String = marks(0).SelectSingleNode("k:styleUrl", ns).InnerText.TrimStart("#"c)
            Dim style As XmlNode = doc.SelectSingleNode("//k:Style[@id='" & styleId & "']", ns)
            Assert.Equal("http://maps.google.com/mapfiles/kml/pushpin/ylw-pushpin.png", style.SelectSingleNode("k:IconStyle/k:Icon/k:href", ns).InnerText)
            Assert.Contains("LorvoBex", style.SelectSingleNode("k:BalloonStyle/k:text", ns).InnerText)
            ' The frmRegisterInfo notice opens during this export and is answered by Answers.
            Assert.Contains(answers.Seen, Function(s) s.StartsWith("frmRegisterInfo:LorvoBex is Shareware"))
        End Using
        ' After this export no editor is left referenced, unlike the ToolStripButton2 path in the
        ' feet and metres test, which keeps using it.
        Assert.Null(KmlEditor)
        host.Close()
    End Sub

    <Fact>
    Public Sub SaveAsWritesPolygonsWithHolesMultipartsCentroidLabelsAndFolders()
        ' A 0.1° square with a 0.06° hole centred in it, so the hole does not move the centroid
        ' label off (15.05, 42.05).
        Dim outer As LinearRing = Ring(15, 42, 15, 42.1, 15.1, 42.1, 15.1, 42, 15, 42)
        Dim hole As LinearRing = Ring(15.02, 42.02, 15.08, 42.02, 15.08, 42.08, 15.02, 42.08, 15.02, 42.02)
        Dim park As Polygon = Factory.CreatePolygon(outer, {hole})
        ' Two triangles in one feature, for the MultiGeometry case.
        Dim islands As MultiPolygon = Factory.CreateMultiPolygon({Factory.CreatePolygon(Ring(16, 43, 16, 43.1, 16.1, 43.1, 16, 43)), Factory.CreatePolygon(Ring(17, 44, 17, 44.1, 17.1, 44.1, 17, 44))})
        Dim parks As String = WriteShapefile("parks", Geo, Feature(park, "NAME", "Park", "KIND", "green"), Feature(islands, "NAME", "Islands", "KIND", "water"), Feature(Factory.CreatePolygon(Ring(18, 45, 18, 45.1, 18.1, 45.1, 18, 45)), "NAME", "Pond", "KIND", "water"))
        Dim host As MapWindow.MainForm = StartHost(parks)
        Using answers As New Answers(Path.Combine(NewFolder(), "parks.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ed.cboFeatureName.Text = "NAME"
                                                      ed.cboFolderField.Text = "KIND"
                                                      ed.chkOrderFolders.Checked = True
                                                      ed.chkCreateCentroid.Checked = True
                                                      ed.txtOpacity.Text = "50"
                                                      ' Set last in the setup; with it on, the test
                                                      ' expects the Document id to begin with the
                                                      ' shapefile path followed by "[$]".
                                                      ed.mnuMakeEditable.PerformClick()
                                                  End Sub, Sub(ed) ed.mnuSaveAs.PerformClick(), answers)
            Dim ns As XmlNamespaceManager = Kml(doc)
            Assert.StartsWith(parks & "[$]", doc.SelectSingleNode("//k:Document", ns).Attributes("id").Value)
            Dim style As XmlNode = doc.SelectSingleNode("//k:Style[@id='" & doc.SelectSingleNode("//k:Folder[k:name='green']/k:Placemark/k:styleUrl", ns).InnerText.TrimStart("#"c) & "']", ns)
            ' Opacity 50 shows up as alpha 80 hex (128 of 255) at the front of the aabbggrr
            ' colour, and fill stays 1.
            Assert.Equal("80B48246", style.SelectSingleNode("k:PolyStyle/k:color", ns).InnerText)
            Assert.Equal("1", style.SelectSingleNode("k:PolyStyle/k:fill", ns).InnerText)
            ' With ordered folders and centroids on, the Labels folder comes first, then the KIND
            ' values in order: green, then water.
            Assert.Equal({"Labels", "green", "water"}, doc.SelectNodes("//k:Document/k:Folder/k:name", ns).Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray)
            Dim parkMark As XmlNode = doc.SelectSingleNode("//k:Folder[k:name='green']/k:Placemark", ns)
            Assert.NotNull(parkMark.SelectSingleNode("k:Polygon/k:outerBoundaryIs", ns))
            ' Exactly one inner boundary, for the one hole.
            Assert.Equal(1, parkMark.SelectNodes("k:Polygon/k:innerBoundaryIs", ns).Count)
            Dim islandMark As XmlNode = doc.SelectSingleNode("//k:Folder[k:name='water']/k:Placemark[k:name='Islands']", ns)
            ' The two-polygon feature is written as one placemark whose MultiGeometry holds two
            ' Polygons.
            Assert.Equal(2, islandMark.SelectNodes("k:MultiGeometry/k:Polygon", ns).Count)
            Dim label As Double() = Coordinates(doc.SelectSingleNode("//k:Folder[k:name='Labels']/k:Placemark[k:name='Park']/k:Point/k:coordinates", ns))(0)
            Assert.Equal(15.05, label(0), 6)
            Assert.Equal(42.05, label(1), 6)
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub PolygonRingsAreToldApartByTheirWindingInMetres()
        ' The shell is in UTM metres and runs clockwise: up, right, down. The hole's shoelace sum
        ' is +60000 (30000 m², counter-clockwise), yet at its start vertex (500200, 4649200) the
        ' turn is clockwise, so its winding can only be read from the whole ring.
        Dim shell As LinearRing = Ring(500000, 4649000, 500000, 4649400, 500400, 4649400, 500400, 4649000, 500000, 4649000)
        ' An L-shaped hole, counter-clockwise, starting at its inner corner.
        Dim hole As LinearRing = Ring(500200, 4649200, 500200, 4649300, 500100, 4649300, 500100, 4649100, 500300, 4649100, 500300, 4649200, 500200, 4649200)
        Dim sf As New MapWinGIS.Shapefile
        sf.Open(WriteShapefile("lots", Utm33, Feature(Factory.CreatePolygon(shell, {hole}), "NAME", "Lot")))
        Dim zero As Boolean
        ' One polygon with one inner ring must come back: the hole stays a hole of the shell and
        ' is not read as a second outer polygon.
        Dim lot As KmlPolygonCollection = New ShapeHandler2().GetPolygonCollection(sf.Shape(0), 0, True, zero)
        Assert.Single(lot.KmlPolygon)
        Assert.Single(lot.KmlPolygon(0).InnerRing)
    End Sub

    <Fact>
    Public Sub LinesAndMultipartLinesAreWrittenAtATypedHeightInFeetThenInMetres()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main"), Feature(Factory.CreateMultiLineString({Line(16, 43, 16.1, 43.1), Line(17, 44, 17.1, 44.1)}), "NAME", "Split"))
        Dim host As MapWindow.MainForm = StartHost(roads)
        Using answers As New Answers(Path.Combine(NewFolder(), "roads.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ' Heights are typed in feet: 100 ft × 0.3048 = 30.48
                                                      ' m on every vertex, and altitudeMode is written in
                                                      ' lower case.
                                                      ed.cboAltitudeMode.Text = "Absolute"
                                                      ed.rdoInput.Checked = True
                                                      ed.txtHeight.Text = "100"
                                                      ed.cboUnits.Text = "feet"
                                                  End Sub, Sub(ed) ed.ToolStripButton2.PerformClick(), answers)
            Dim ns As XmlNamespaceManager = Kml(doc)
            ' Placemark ids are the shape indexes: 0 is the single line, 1 is the two-part one.
            Dim oneLine As XmlNode = doc.SelectSingleNode("//k:Placemark[@id='0']/k:LineString", ns)
            Assert.Equal("absolute", oneLine.SelectSingleNode("k:altitudeMode", ns).InnerText)
            Assert.Equal({15.0, 42.0, 30.48}, Coordinates(oneLine.SelectSingleNode("k:coordinates", ns))(0).Select(Function(v) Math.Round(v, 2)).ToArray)
            Dim parts As XmlNodeList = doc.SelectNodes("//k:Placemark[@id='1']/k:MultiGeometry/k:LineString/k:coordinates", ns)
            Assert.Equal(2, parts.Count)
            ' The typed height reaches the second part as well.
            Assert.Equal(30.48, Math.Round(Coordinates(parts(1))(0)(2), 2))

            ' A second file is queued because Save and Load prompts again; the editor stays open
            ' after ToolStripButton2, so KmlEditor can be changed and clicked once more.
            Dim metres As String = Path.Combine(NewFolder(), "roads.kml")
            answers.Files.Enqueue(metres)
            KmlEditor.cboUnits.Text = "meters"
            KmlEditor.ToolStripButton2.PerformClick()
            doc = LoadKml(metres)
            ' In metres the typed 100 is written unchanged.
            Assert.Equal(100.0, Coordinates(doc.SelectSingleNode("//k:Placemark[@id='0']/k:LineString/k:coordinates", Kml(doc)))(0)(2))
            KmlEditor.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub SortedExportWithRolloverWritesPlacemarksInNameOrderUnderStyleMaps()
        ' File order is C, A, B, so the sorted output has to reorder it.
        Dim wells As String = WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "C"), Feature(Pt(15.1, 42), "NAME", "A"), Feature(Pt(15.2, 42), "NAME", "B"))
        Dim host As MapWindow.MainForm = StartHost(wells)
        Using answers As New Answers(Path.Combine(NewFolder(), "wells.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ed.cboFeatureName.Text = "NAME"
                                                      ed.chkOrderByFeatureName.Checked = True
                                                      ed.chkRollOver.Checked = True
                                                  End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
            Dim ns As XmlNamespaceManager = Kml(doc)
            Dim marks As XmlNodeList = doc.SelectNodes("//k:Placemark", ns)
            Assert.Equal({"A", "B", "C"}, marks.Cast(Of XmlNode).Select(Function(p) p.SelectSingleNode("k:name", ns).InnerText).ToArray)
            ' With rollover, the placemark's styleUrl points at a StyleMap, and every Pair in that
            ' map must point at a Style present in the document.
            Dim map As XmlNode = doc.SelectSingleNode("//k:StyleMap[@id='" & marks(0).SelectSingleNode("k:styleUrl", ns).InnerText.TrimStart("#"c) & "']", ns)
            For Each pair As XmlNode In map.SelectNodes("k:Pair", ns)
                Assert.NotNull(doc.SelectSingleNode("//k:Style[@id='" & pair.SelectSingleNode("k:styleUrl", ns).InnerText.TrimStart("#"c) & "']", ns))
            Next
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub SaveAsTakesPointHeightsFromZInFeet()
        ' A point with Z 100; with ZVals and feet it becomes 30.48 m.
        Dim wells As String = WriteShapefile("wells", Geo, Feature(Factory.CreatePoint(New CoordinateZ(15, 42, 100)), "NAME", "A"))
        Dim host As MapWindow.MainForm = StartHost(wells)
        Using answers As New Answers(Path.Combine(NewFolder(), "wells.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ed.cboAltitudeMode.Text = "Relative To Ground"
                                                      ed.rdoZVals.Checked = True
                                                      ed.cboUnits.Text = "feet"
                                                  End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
            Assert.Equal(30.48, Math.Round(Coordinates(doc.SelectSingleNode("//k:Point/k:coordinates", Kml(doc)))(0)(2), 2))
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub EvaluationStopsAt500FeaturesAndListsShapesWithoutPoints()
        ' 502 features in all: shape 0 is an empty line, followed by 501 roads whose end x differs
        ' (15.001 up to 15.501).
        Dim features As New List(Of NetTopologySuite.Features.Feature)
        features.Add(Feature(Factory.CreateLineString(), "NAME", "empty"))
        For i As Integer = 1 To 501
            features.Add(Feature(Line(15, 42, 15 + i / 1000, 42.1), "NAME", "road" & i))
        Next
        Dim roads As String = WriteShapefile("roads", Geo, features.ToArray)
        Dim host As MapWindow.MainForm = StartHost(roads)
        Using answers As New Answers(Path.Combine(NewFolder(), "roads.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                  End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
            ' Exactly 500 placemarks are written, and the empty shape 0 is reported in the error
            ' form instead of being written.
            Assert.Equal(500, doc.SelectNodes("//k:Placemark", Kml(doc)).Count)
            Dim errors As frmOutputErrors = Application.OpenForms.OfType(Of frmOutputErrors).Single
            Assert.Equal("Shape number 0 skipped -- Zero Geometry", errors.RichTextBox1.Text.Trim)
            errors.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub SaveAndLoadOpensTheKmlInGoogleEarth()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main"))
        Dim host As MapWindow.MainForm = StartHost(roads)
        Dim out As String = Path.Combine(NewFolder(), "roads.kml")
        Using answers As New Answers(out)
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                  End Sub, Sub(ed) ed.ToolStripButton2.PerformClick(), answers)
            Assert.Equal(1, doc.SelectNodes("//k:Placemark", Kml(doc)).Count)
            ' Save and Load writes the KML and then passes that path to EARTHLib.ApplicationGE,
            ' which records it last in OpenedFiles.
            Assert.Equal(out, EARTHLib.ApplicationGE.OpenedFiles.Last)
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub NetworkLinkWritesTheLinkAndReloadsWithoutAskingAgain()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Main"))
        Dim host As MapWindow.MainForm = StartHost(roads)
        Dim out As String = Path.Combine(NewFolder(), "roads.kml")
        Using answers As New Answers(out)
            Dim editor As frmMapWin2KML = OpenEditor(host)
            ' Network Link writes the data KML to the queued path, plus a sibling "_Link.kml"
            ' whose href is that data path.
            editor.ToolStripButton4.PerformClick()
            Dim link As XmlDocument = LoadKml(out.Replace(".kml", "_Link.kml"))
            Assert.Equal(out, link.SelectSingleNode("//*[local-name()='href']").InnerText)
            Assert.Equal(1, LoadKml(out).SelectNodes("//*[local-name()='Placemark']").Count)
            ' Once the data file is deleted, the second click must rewrite it at the same path
            ' without another save dialog and open the link file.
            File.Delete(out)
            editor.ToolStripButton4.PerformClick()
            Assert.True(File.Exists(out))
            Assert.Equal(out.Replace(".kml", "_Link.kml"), EARTHLib.ApplicationGE.OpenedFiles.Last)
            Assert.Equal(1, answers.Seen.Where(Function(s) s.StartsWith("DialogForm")).Count)
            editor.Close()
        End Using
        host.Close()
    End Sub

    <Fact>
    Public Sub ExportsOnlyTheSelectedFeaturesSortedByName()
        Dim wells As String = WriteShapefile("wells", Geo, Feature(Pt(15, 42), "NAME", "C", "DEPTH", 1), Feature(Pt(15.1, 42), "NAME", "A", "DEPTH", 2), Feature(Pt(15.2, 42), "NAME", "B", "DEPTH", 3))
        Dim host As MapWindow.MainForm = StartHost(wells)
        ' Shapes 0 (C) and 2 (B) are selected in the host before the export.
        host.AddByIndex(0, Drawing.Color.Yellow)
        host.AddByIndex(2, Drawing.Color.Yellow)
        Using answers As New Answers(Path.Combine(NewFolder(), "wells.kml"))
            Dim doc As XmlDocument = Export(host, Sub(ed)
                                                      ed.cboFeatureName.Text = "NAME"
                                                      ed.chkOrderByFeatureName.Checked = True
                                                      ed.rdoExportSelected.Checked = True
                                                      ' rdoInput is unchecked before rdoAttribute is
                                                      ' checked, so heights come from DEPTH: B gets 3 and
                                                      ' C gets 1.
                                                      ed.rdoInput.Checked = False
                                                      ed.rdoAttribute.Checked = True
                                                      ed.cboAltitudeAttributeField.Text = "DEPTH"
                                                  End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
            Dim ns As XmlNamespaceManager = Kml(doc)
            Dim marks As XmlNodeList = doc.SelectNodes("//k:Placemark", ns)
            Assert.Equal({"B", "C"}, marks.Cast(Of XmlNode).Select(Function(p) p.SelectSingleNode("k:name", ns).InnerText).ToArray)
            Assert.Equal({3.0, 1.0}, marks.Cast(Of XmlNode).Select(Function(p) Coordinates(p.SelectSingleNode("k:Point/k:coordinates", ns))(0)(2)).ToArray)
        End Using
        ' Exporting leaves the host's selection as it was.
        Assert.Equal(2, host.NumSelected)
        host.Close()
    End Sub

    <Fact>
    Public Sub ExportsOnlyTheFeaturesInTheCurrentViewWithinOrIntersecting()
        Dim roads As String = WriteShapefile("roads", Geo, Feature(Line(15, 42, 15.1, 42.1), "NAME", "Inside"), Feature(Line(15.05, 42.05, 16, 43), "NAME", "Crossing"), Feature(Line(17, 44, 17.1, 44.1), "NAME", "Outside"))
        Dim host As MapWindow.MainForm = StartHost(roads)
        Dim view As New MapWinGIS.Extents
        ' View 14.9–15.5 by 41.9–42.5: "Inside" lies wholly in it, "Crossing" starts at 15.05,
        ' 42.05 and leaves it, and "Outside" at 17, 44 misses it.
        view.SetBounds(14.9, 41.9, 0, 15.5, 42.5, 0)
        host.Extents = view
        For Each within As Boolean In {True, False}
            ' A new Answers for each pass, so each export gets its own file.
            Using answers As New Answers(Path.Combine(NewFolder(), "roads.kml"))
                Dim doc As XmlDocument = Export(host, Sub(ed)
                                                          ed.cboFeatureName.Text = "NAME"
                                                          ed.rdoExportCurrentView.Checked = True
                                                          ed.rdoWithin.Checked = within
                                                          ed.rdoIntersects.Checked = Not within
                                                      End Sub, Sub(ed) ed.ToolStripButton1.PerformClick(), answers)
                Dim names As String() = doc.SelectNodes("//*[local-name()='Placemark']/*[local-name()='name']").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray
                ' Within keeps only the line that is wholly inside; Intersects also keeps the one
                ' that crosses the edge.
                Assert.Equal(If(within, {"Inside"}, {"Inside", "Crossing"}), names)
            End Using
        Next
        host.Close()
    End Sub
End Class
