' Turns the shapes of the current shapefile into KML polygon placemarks or GeoRSS items, and
' registers the shared KML styles those placemarks point to. The polygon drivers walk the shapes
' either in the order held in _currentKml.m_cSortedCollection or by plain index. For each shape
' they read name, snippet, description and folder values from attribute columns, build geometry
' through ExtractPolygons, attach the placemark, then call RegisterPolyStyle and the centroid
' label helpers. ExportAsGeoRss opens the m_GeoRss writer before StartRoutine and closes it
' afterwards, and the point and polyline routines write one item per shape through it. All loops
' share the _currentKml settings, m_sErrorList, ProgressBar1 and the licence counter
' m_iEvalFeatureCount.
Imports MapWinGIS
Imports System.IO
Imports System.Xml
Imports System.Globalization

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


#End Region

#Region " Class Fields "
    ' hold unique style ID for kml output
    'core class of the application

    '6-05-2008
#End Region


    'change to extract polygons and section code to match point naming conventions
    Private Sub SortedWinMapPolygon()
        'called from ConvertSelectedToKml or ConvertActiveToKML
        'Places the conversion polys into folders based on a valid 
        '   attribute column in the shapefile.
        SortDataByFeature()

        ' SortDataByFeature is called before m_cSortedCollection is read below, so the sorted
        ' order is in place when the loop starts.
        Dim shp As MapWinGIS.IShape
        Dim pDocElement As XmlNode = Nothing
        Dim pPlacemark As XmlNode
        Dim sCount, FeatureKey As Integer
        Dim pFolder As XmlNode = Nothing
        Dim bPoly As Boolean
        Dim sFeature As String = ""
        Dim sDesc As String = ""
        Dim sAttributes As String = ""
        Dim sSnipet As String = ""
        Dim sName As String = ""
        Dim sFolder As String = ""
        ' bOneLabel selects where centroid labels go: True puts them in the document through
        ' CreateCentroidLabel, False puts them in a separate "Labels" folder held in pFolder.
        Dim bOneLabel As Boolean = False

        Me.ProgressBar1.Visible = True
        Me.ProgressBar1.Maximum = _currentKml.m_sf.NumShapes
        Me.ProgressBar1.Minimum = 0

        ' Every placemark built in the loop hangs under this document node, either directly or
        ' through a feature folder.
        pDocElement = m_KML.AddDocument(m_KML.KmlNode, _
                                              _currentKml.m_bDocOpen, _
                                              _currentKml.m_bDocLocked, _
                                              _currentKml.m_sKmlLayerName)
        ' The evaluation counter is reset per export, so the 500-feature demo limit applies to
        ' each run separately.
        m_iEvalFeatureCount = 0
        If _currentKml.m_bCreateCentroids = True Then
            If _currentKml.m_bCentroidsAsMultiGeom Then
                bOneLabel = True  ' to add label at the end of kml label folder
            Else : pFolder = m_KML.AddFolder(m_KML.GetDocumentNode, "Labels", "", False)
            End If
        End If

        ' When the button shows "Show All", the map is currently showing only a selection, and
        ' RestoreMainView is called before the shapes are read.
        If btnShowSelected.Text = "Show All" Then RestoreMainView()

        ' m_cSortedCollection is indexed from 1, and each entry is a shape index into m_sf, so
        ' shapes are visited in sorted order rather than file order.
        For sCount = 1 To _currentKml.m_cSortedCollection.Count
            FeatureKey = _currentKml.m_cSortedCollection(sCount)
            shp = _currentKml.m_sf.Shape(FeatureKey)       ' can't use For Each loop here because access depends on m_cSortedCollection

            ' Shapes with no vertices produce no placemark; they are only logged in the Else
            ' branch and do not count toward the demo limit.
            If Not (shp.numPoints = 0) Then
                ' sDesc keeps its value only when attributes are used; it is cleared after each
                ' shape so one feature's description never carries into the next.
                If _currentKml.m_bUseAttribute Then sDesc = GetAttributeString(FeatureKey)
                ' A column index of -1 means no name column was chosen, so the placemark gets an
                ' empty name instead of an attribute lookup.
                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sFeature = ""
                Else
                    sFeature = GetAttribute(_currentKml.m_iFeatureNameIndex, FeatureKey)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnipet = ""
                Else
                    sSnipet = GetAttribute(_currentKml.m_iSnippetNameIndex, FeatureKey)
                End If

                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sFolder = GetAttribute(_currentKml.m_iFolderAttributeIndex, FeatureKey)
                    ' An empty folder attribute is mapped to "No Value", so such features are
                    ' grouped in one folder instead of one with an empty name.
                    If sFolder.Length = 0 Then sFolder = "No Value"
                End If
                ' The shape index is passed as the placemark's attribute text, which ties each
                ' placemark back to its row in the shapefile.
                sAttributes = FeatureKey.ToString
                pPlacemark = m_KML.CreatePlacemark(sFeature, sDesc, sAttributes.ToString, sSnipet, True, False)
                ' ExtractPolygons fills the placemark with geometry and returns False when no
                ' polygon collection could be built; the placemark is then left unattached.
                bPoly = ExtractPolygons(pPlacemark, shp, FeatureKey, bOneLabel)


                If bPoly = True Then
                    If _currentKml.m_bOrganizeByFolderAttribute Then
                        m_KML.AddPlacemarkToFeatureFolder(pPlacemark, pDocElement, _
                                                sFolder, _
                                                _currentKml.m_bFolderOpen, _
                                                _currentKml.m_bFolderLocked)
                    Else : m_KML.AddPlacemark(pPlacemark, pDocElement)
                    End If
                End If

                ' The style is looked up and linked even when the placemark was not attached, so a
                ' style node may still be written for such a shape.
                RegisterPolyStyle(FeatureKey, pPlacemark)

                'creates a folder for labels, if labels requested

                If _currentKml.m_bCreateCentroids Then
                    Try
                        If bOneLabel Then
                            CreateCentroidLabel(pDocElement, shp, sFeature, sDesc, sSnipet, FeatureKey, sAttributes)
                        Else    ' centroids in label folder
                            ' The element index passed to AddCentroidLabel is the sort position,
                            ' except that position 1 is turned into 0; for example positions 1, 2,
                            ' 3 give 0, 2, 3.
                            Dim ptAsElementIdx As Integer = sCount
                            If ptAsElementIdx = 1 Then ptAsElementIdx = 0
                            AddCentroidLabel(pFolder, shp, sFeature, sDesc, sSnipet, FeatureKey, sAttributes, ptAsElementIdx)
                        End If
                    Catch ex As Exception
                        ' A centroid failure is only appended to m_sErrorList, so the polygon
                        ' already added stays in the output and the loop goes on.
                        m_sErrorList = m_sErrorList & "Error Creating centroid for at index " & FeatureKey.ToString
                    End Try
                    sDesc = ""
                End If

                ' Progress is reported as the sort position plus one, against a maximum set to the
                ' shape count.
                MoveProgressBar(Me.ProgressBar1, sCount + 1, _currentKml.m_sf.Filename, False)
                'Counters and exit conditions.  
                'ID is incremented here for future use when styles are applied
                sDesc = ""
                sFeature = ""
                ' Without a valid licence, a demo licence stops the export after 500 written
                ' features; any other invalid licence stops after the first feature has been
                ' written.
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo Then
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    Else
                        Exit For
                    End If
                End If
            Else
                '12-05-2008
                m_sErrorList = m_sErrorList & "Shape number " & _
                         FeatureKey.ToString & _
                         " skipped -- Zero Geometry" & _
                         vbCr
            End If

        Next

        ' Feature folders are collected while placemarks are added and only attached to the
        ' document here, after every placemark has been placed, with m_bOrderFolders passed along.
        If _currentKml.m_bOrganizeByFolderAttribute Then
            m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        ' Cleanup runs after the loop, whether it ended normally or through a licence exit.
        Cleanup()
    End Sub

    ' for basic MapWin Export
    Private Sub WinMapPolygon()
        ' Walks every shape in file order rather than sorted order, and otherwise follows the same
        ' per-shape steps as SortedWinMapPolygon.
        Dim pDocElement As XmlNode
        Dim pFolder As XmlNode
        Dim pShape As IShape
        Dim sFeatures As String
        Dim sDesc As String
        Dim sAttributes As String
        Dim sSnipet As String
        Dim bPoly As Boolean
        Dim pPlacemark As XmlNode
        Dim sName As String
        Dim sFolder As String
        Dim bOneLabel As Boolean
        Dim k As Integer
        Dim pTempElement As XmlNode = Nothing

        k = 0
        sName = ""
        sFolder = ""

        sDesc = ""
        sAttributes = ""
        sFeatures = ""
        sSnipet = ""
        bOneLabel = False
        Me.ProgressBar1.Visible = True

        Me.ProgressBar1.Maximum = _currentKml.m_sf.NumShapes()


        Me.ProgressBar1.Minimum = 0

        ' For editable output, the shapefile path, the "[$]" marker and a fresh GUID are joined
        ' and passed to AddDocument as a fifth argument, so two exports of the same file never
        ' pass the same string.
        If _currentKml.m_bMakeEditable Then
            Dim gufn As String
            gufn = _currentKml.m_sf.Filename & "[$]" & System.Guid.NewGuid.ToString
            pDocElement = m_KML.AddDocument(m_KML.KmlNode, _
                                            _currentKml.m_bDocOpen, _
                                            _currentKml.m_bDocLocked, _
                                            _currentKml.m_sKmlLayerName, _
                                            gufn)
        Else
            pDocElement = m_KML.AddDocument(m_KML.KmlNode, _
                                            _currentKml.m_bDocOpen, _
                                            _currentKml.m_bDocLocked, _
                                            _currentKml.m_sKmlLayerName)
        End If
        m_iEvalFeatureCount = 0
        If _currentKml.m_bCreateCentroids = True Then
            If _currentKml.m_bCentroidsAsMultiGeom Then
                bOneLabel = True
            Else
                pFolder = m_KML.AddFolder(m_KML.GetDocumentNode, "Labels", "", False)

            End If
        End If

        For k = 0 To _currentKml.m_sf.NumShapes() - 1
            pShape = _currentKml.m_sf.Shape(k)
            ' Shapes with no vertices are skipped and logged in the Else branch below.
            If pShape.numPoints > 0 Then
                If _currentKml.m_bUseAttribute Then sDesc = GetAttributeString(k)

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sFeatures = ""
                Else
                    sFeatures = GetAttribute(_currentKml.m_iFeatureNameIndex, k)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnipet = ""
                Else
                    sSnipet = GetAttribute(_currentKml.m_iSnippetNameIndex, k)
                End If

                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sFolder = GetAttribute(_currentKml.m_iFolderAttributeIndex, k)
                    If sFolder.Length = 0 Then sFolder = "No Value"
                End If

                sAttributes = k.ToString

                pPlacemark = m_KML.CreatePlacemark(sFeatures, sDesc, sAttributes.ToString, sSnipet, True, False)
                ' Geometry extraction, attaching and style registration share one Try, so a
                ' failure in any of them is logged with its message and the shape's label is still
                ' attempted.
                Try
                    bPoly = ExtractPolygons(pPlacemark, pShape, k, bOneLabel)

                    If bPoly = True Then
                        If _currentKml.m_bOrganizeByFolderAttribute Then
                            m_KML.AddPlacemarkToFeatureFolder(pPlacemark, pDocElement, _
                                                    sFolder, _
                                                    _currentKml.m_bFolderOpen, _
                                                    _currentKml.m_bFolderLocked)
                        Else
                            m_KML.AddPlacemark(pPlacemark, pDocElement)
                        End If
                    End If
                    RegisterPolyStyle(k, pPlacemark)
                Catch ex As Exception
                    '12-05-2008
                    m_sErrorList = m_sErrorList & _
                             ex.Message & _
                             vbCr
                End Try

                'creates a folder for labels, if labels requested

                If _currentKml.m_bCreateCentroids Then
                    Try
                        If bOneLabel Then
                            CreateCentroidLabel(pDocElement, pShape, sFeatures, sDesc, sSnipet, k, sAttributes)
                        Else
                            ' Here the label's element index is the shape index k itself, unlike
                            ' the sorted driver, which maps its first position to 0.
                            AddCentroidLabel(pFolder, pShape, sFeatures, sDesc, sSnipet, k, sAttributes, k)
                        End If
                    Catch ex As Exception
                        m_sErrorList = m_sErrorList & "Error Creating centroid for at index " & k.ToString
                    End Try
                    sDesc = ""
                End If
                ' k is zero-based, so k + 1 is the number of shapes handled so far.
                MoveProgressBar(Me.ProgressBar1, k + 1, _currentKml.m_sf.Filename, False)
                'Counters and exit conditions.  
                'ID is incremented here for future use when styles are applied

                sDesc = ""
                sFeatures = ""
                ' Same licence rule as the sorted driver: a demo stops at 500 written features,
                ' any other invalid licence after the first.
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo Then
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    Else
                        'wrong kind of license
                        Exit For
                    End If
                End If
            Else
                '12-05-2008
                m_sErrorList = m_sErrorList & "Shape number " & _
                         k.ToString & _
                         " skipped -- Zero Geometry" & _
                         vbCr
            End If

        Next

        If _currentKml.m_bOrganizeByFolderAttribute Then
            m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        Cleanup()
    End Sub

    ''' <summary>
    ''' Builds the KML geometry of one shape inside pPlacemark and returns True when a polygon
    ''' collection was produced. The height comes from the attribute row iFieldIndex, reprojection
    ''' is set on the shape handler before conversion, and a single polygon goes straight under the
    ''' placemark while two or more go under one MultiGeometry node.
    ''' </summary>
    Private Function ExtractPolygons(ByRef pPlacemark As XmlNode, _
                                    ByRef pShape As MapWinGIS.Shape, _
                                    ByVal iFieldIndex As Integer, _
                                    ByVal bCPs As Boolean) As Boolean
        ' bAs25D starts False and is handed to GetPolygonCollection; when it is False after the
        ' loop, the last polygon is clamped.
        Dim bAs25D As Boolean

        Dim dHeight As Double
        Dim i As Integer
        Dim pMultGeom, pPolygon As XmlNode
        Dim poly As KmlPolygonCollection

        Dim pFill As XmlNode

        Dim oShapeHandler As New ShapeHandler2

        bAs25D = False
        Dim sTempString As String = ""
        Dim sTempArray As String = ""

        ' The height value is read for the shape's row and passed into the coordinate conversion.
        dHeight = GetHeightVal(iFieldIndex)

        ' Projection info must be set before GetPolygonCollection, because that call is where the
        ' coordinates are converted.
        If _currentKml.m_bReproject Then
            oShapeHandler.SetProjectionInfo(_currentKml.m_sfProjection, _currentKml._targetProjection)
        End If
        poly = oShapeHandler.GetPolygonCollection(pShape, dHeight, _currentKml.m_bIsMetric, bAs25D)

        ' Without a polygon collection nothing is added, and the False result tells the caller not
        ' to attach the placemark.
        If poly Is Nothing Then Return False
        ' pMultGeom is only assigned when there are two or more polygons, which is also the only
        ' case in which the loop below reads it.
        If poly.KmlPolygon.Count > 1 Then  'is MultiGeom
            pMultGeom = m_KML.AddMultiGeometry(pPlacemark)
        End If

        For i = 0 To poly.KmlPolygon.Count - 1
            If poly.KmlPolygon.Count > 1 Then
                pPolygon = m_KML.AddPolygon(pMultGeom, "", _
                                         _currentKml.m_sExtrude, _
                                         _currentKml.m_sTessellate, _
                                         _currentKml.m_AltitudeMode)
            Else
                pPolygon = m_KML.AddPolygon(pPlacemark, "", _
                                      _currentKml.m_sExtrude, _
                                      _currentKml.m_sTessellate, _
                                      _currentKml.m_AltitudeMode)
            End If


            Dim kmlPoly As KmlPolygon = poly.KmlPolygon.Item(i)
            ' The outer ring's text is written with True as the first argument to SetPolyCoords,
            ' and inner rings below with False, so each polygon gets one outer boundary followed
            ' by its holes.
            sTempString = kmlPoly.OuterRing.ToString

            ' extract outer ring
            pFill = m_KML.SetPolyCoords(True, pPolygon, "", sTempString)
            sTempString = ""

            ' extract inner rings 
            For Each myRing As KmlRing In kmlPoly.InnerRing
                sTempString = myRing.ToString
                pFill = m_KML.SetPolyCoords(False, pPolygon, "", sTempString)
                sTempString = ""
            Next

        Next

        ' pPolygon holds the last polygon created in the loop, so with several polygons only that
        ' one is passed to ClampPlacemark.
        If bAs25D = False Then m_KML.ClampPlacemark(pPolygon)

        If (oShapeHandler.Errors.Length > 0) Then
        End If


        Return True
    End Function

    ''' <summary>
    ''' Exports the current shapefile as a GeoRSS feed; only point and polyline shapefiles are
    ''' accepted, and the user is warned and nothing is written for any other type.
    ''' </summary>
    Private Sub ExportAsGeoRss()
        'Check licensing status
        If _currentKml.m_sf.ShapefileType = ShpfileType.SHP_POINT Or _currentKml.m_sf.ShapefileType = ShpfileType.SHP_POLYLINE Then

        Else
            MessageBox.Show("GeoRSS currently only works with simple point and polyline shapefiles.", "GeoRSS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' An invalid licence shows the alert but still goes on unless the licence info reads
        ' "Expired".
        If Not m_bValidLicense Then LicenseAlert()
        If m_sLicenseInfo = "Expired" Then Exit Sub

        ' This is cleared while the GeoRSS file is chosen and set back to True at the end, or
        ' when the dialog is cancelled.
        _currentKml.m_bSaveAsKml = False
        GetSaveFileInfo()
        ' An empty path after the save dialog means no file was chosen; the KML flag is restored
        ' before leaving so later KML exports are not affected.
        If _currentKml.m_sFilePath = "" Then _currentKml.m_bSaveAsKml = True : Exit Sub

        ' m_GeoRss is created before StartRoutine because PointGeoRss and PolylineGeoRss in this
        ' file write every item through it.
        m_GeoRss = New Fenvidor.GeoRss(_currentKml.m_sFilePath, _currentKml.m_bUseAttribute)
        ' The channel header is written once, before any items, using the feature name, a
        ' description built from the shapefile name, a fixed link and the current local date and
        ' time.
        m_GeoRss.writeChannel(_currentKml.m_sFeatureName, _
                              "Export of Shapefile " & _currentKml.m_sfName, _
                              "http://kmlexport.example", _
                              Date.Now.ToString)

        ' The feed is closed whether or not StartRoutine succeeds, so the file is released.
        StartRoutine()
        m_GeoRss.Close()

        _currentKml.m_bSaveAsKml = True
    End Sub

    Private Sub SortedPointGeoRss()

    End Sub

    'this is main driver that builds the GeoRSS for points
    Private Sub PointGeoRss()
        ' Writes one GeoRSS point item per shape, in file order, through m_GeoRss. Unlike the
        ' polyline routine it does not skip shapes without vertices; their coordinates stay "0".
        Dim pShape As IShape
        Dim j As Integer

        Dim sName As String = ""
        Dim sDesc As String = ""

        Dim sAttributes As String = ""
        Dim sSnipit As String = ""

        Me.ProgressBar1.Visible = True

        Me.ProgressBar1.Maximum = _currentKml.m_sf.NumShapes()


        Me.ProgressBar1.Minimum = 0

        m_iEvalFeatureCount = 0

        For j = 0 To _currentKml.m_sf.NumShapes() - 1
            pShape = _currentKml.m_sf.Shape(j)

            ' A description is only taken when attributes are used and the description box is
            ' ticked; since sDesc is cleared at the end of each pass, an unticked box always gives
            ' an empty description.
            If _currentKml.m_bUseAttribute Then
                If chkRssExportDescription.Checked = True Then
                    sDesc = GetAttributeString(j)
                End If
            Else
                sDesc = ""
            End If

            If _currentKml.m_iFeatureNameIndex = -1 Then
                sName = ""
            Else
                sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
            End If

            If _currentKml.m_iSnippetNameIndex = -1 Then
                sSnipit = ""
            Else
                sSnipit = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
            End If
            ' The attribute list starts empty, so an item written without the attributes box
            ' ticked carries no attribute values.
            Dim gssAttributes As New List(Of Fenvidor.gisAttribute)

            If chkRssExportAttributes.Checked = True Then
                gssAttributes = CollectAttributeValues(j)
            End If


            ' Both coordinates default to "0", which is what an item gets when the shape has no
            ' vertices.
            Dim lat As String = "0"
            Dim longit As String = "0"

            ' ExtractGssPoint stores the Y value in its second argument and the X value in its
            ' third, so longit receives Y and lat receives X before both are passed to ItemWriter.
            ExtractGssPoint(pShape, longit, lat)

            m_GeoRss.ItemWriter(sName, sDesc, sSnipit, gssAttributes, longit, lat)

            MoveProgressBar(Me.ProgressBar1, j + 1, _currentKml.m_sf.Filename, False)

            sDesc = ""
            sName = ""

            ' Same licence rule as the KML drivers: a demo stops at 500 items, any other invalid
            ' licence after the first.
            If m_bValidLicense = False Then
                If m_bLicenseIsDemo Then
                    m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                    If m_iEvalFeatureCount = 500 Then
                        Exit For
                    End If
                Else
                    'wrong kind of license
                    Exit For
                End If
            End If
        Next

        Cleanup()

    End Sub

    ''' <summary>
    ''' Reads the shape's vertices as invariant-format text, reprojecting each when requested. Every
    ''' vertex overwrites the two ByRef strings, so for a multi-vertex shape only the last vertex is
    ''' returned; for example points (1,2) then (3,4) give latitude "4" and longitude "3".
    ''' </summary>
    Private Sub ExtractGssPoint(ByVal pShape As MapWinGIS.Shape, ByRef latitude As String, ByRef longitude As String)
        Dim j As Integer = 0
        Dim sTempString As String = ""
        Dim i As Integer

        Dim pPoint As MapWinGIS.IPoint
        sTempString = ""

        For i = 0 To pShape.numPoints - 1
            pPoint = pShape.Point(i)

            Dim dX As Double = pPoint.x
            Dim dY As Double = pPoint.y
            If _currentKml.m_bReproject Then
                Dim oShapeHandler As New ShapeHandler2
                oShapeHandler.ReProjectPoint(dX, dY, _currentKml.m_sfProjection, _currentKml._targetProjection)
            End If
            ' _nfi is used for formatting so the decimal separator does not follow the machine's
            ' culture.
            Dim decLat As String = dX.ToString(_nfi)
            Dim decLong As String = dY.ToString(_nfi)

            latitude = decLong
            longitude = decLat
        Next
    End Sub

    'collects attribute values for georss export
    Private Function CollectAttributeValues(ByVal iIndex As Integer) As List(Of Fenvidor.gisAttribute)
        ' Builds one name/value pair per configured attribute for row iIndex. m_sAttributeName and
        ' m_sAttributeNameIndex are read in step, so both must list the same fields in the same
        ' order, and the index list must be at least as long as the name list.
        Dim gssAttributes As IList(Of Fenvidor.gisAttribute)
        gssAttributes = New List(Of Fenvidor.gisAttribute)
        Dim j As Integer

        For j = 0 To _currentKml.m_sAttributeName.Count - 1
            Dim att As Fenvidor.gisAttribute
            att = New Fenvidor.gisAttribute
            att.FieldName = _currentKml.m_sAttributeName.Item(j)
            att.FieldValue = GetAttribute(_currentKml.m_sAttributeNameIndex(j), iIndex)
            gssAttributes.Add(att)
        Next

        Return gssAttributes

    End Function

    ''' <summary>
    ''' Writes one GeoRSS line item per shape with vertices, in file order, and logs shapes without
    ''' vertices to m_sErrorList instead.
    ''' </summary>
    Private Sub PolylineGeoRss()
        Dim pShape As IShape
        Dim j As Integer
        Dim sName As String = ""
        Dim sDesc As String = ""
        Dim sAttributes As String = ""
        Dim sSnipit As String = ""

        Me.ProgressBar1.Visible = True

        Me.ProgressBar1.Maximum = _currentKml.m_sf.NumShapes()


        Me.ProgressBar1.Minimum = 0


        m_iEvalFeatureCount = 0

        For j = 0 To _currentKml.m_sf.NumShapes() - 1
            pShape = _currentKml.m_sf.Shape(j)

            If Not (pShape.numPoints = 0) Then

                If _currentKml.m_bUseAttribute Then
                    If chkRssExportDescription.Checked = True Then
                        sDesc = GetAttributeString(j)
                    End If
                Else
                    sDesc = ""
                End If

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sName = ""
                Else
                    sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnipit = ""
                Else
                    sSnipit = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
                End If


                Dim gssAttributes As New List(Of Fenvidor.gisAttribute)

                If chkRssExportAttributes.Checked = True Then
                    gssAttributes = CollectAttributeValues(j)
                End If


                ' The vertex string from ExtractPolylinePoints is passed to LineItemWriter as the
                ' line's geometry text.
                Dim myPolyLine As String = ExtractPolylinePoints(pShape, j)
                m_GeoRss.LineItemWriter(sName, sDesc, sSnipit, gssAttributes, myPolyLine)

                MoveProgressBar(Me.ProgressBar1, j + 1, _currentKml.m_sf.Filename, False)

                sDesc = ""
                sName = ""
                ' Same licence rule as the other loops: a demo stops at 500 items, any other
                ' invalid licence after the first.
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo Then
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    Else
                        'wrong kind of license
                        Exit For
                    End If
                End If
            Else
                m_sErrorList = m_sErrorList & "Shape number " & _
                         j.ToString & _
                         " skipped -- Zero Geometry" & _
                         vbCr
            End If
        Next

        Cleanup()
    End Sub

    ''' <summary>
    ''' Returns a shape's vertices as one coordinate string. Multi-part shapes go through the shape
    ''' handler's MultiGeometryPoly with a height of 0, and single-part shapes are formatted here
    ''' one vertex at a time.
    ''' </summary>
    Private Function ExtractPolylinePoints(ByRef pShape As MapWinGIS.Shape, ByVal iFieldIndex As Integer) As String
        Dim i As Integer
        Dim pPoint As MapWinGIS.IPoint
        Dim sTempString As String = ""
        Dim sX As String
        Dim sY As String
        If pShape.NumParts > 1 Then 'use geometry to get ext poly
            Dim scMultiGeom As System.Collections.Specialized.StringCollection
            Dim shHand As New LorvoBex.MapWinShapeHandler.ShapeHandler
            ' Projection info has to be set before MultiGeometryPoly so its output is already
            ' reprojected.
            If _currentKml.m_bReproject Then
                shHand.SetProjectionInfo(_currentKml.m_sfProjection, _currentKml._targetProjection)
            End If
            scMultiGeom = New System.Collections.Specialized.StringCollection
            scMultiGeom = shHand.MultiGeometryPoly(pShape, 0, _currentKml.m_bIsMetric)

            ' Each part's string is appended, so the result holds every part in order.
            If scMultiGeom.Count > 1 Then   ' it is a truly a multigeometry with holes
                Dim k As Integer
                For k = 0 To scMultiGeom.Count - 1
                    sTempString = sTempString & scMultiGeom.Item(k)
                Next
            End If
        Else 'not a multi
            ' Each vertex becomes "x,y " with a trailing space; for example vertices (1.5, 2) and
            ' (3, 4) give "1.5,2 3,4 ".
            For i = 0 To pShape.numPoints - 1
                pPoint = pShape.Point(i)

                Dim dX As Double = pPoint.x
                Dim dY As Double = pPoint.y
                If _currentKml.m_bReproject Then
                    Dim oShapeHandler As New LorvoBex.MapWinShapeHandler.ShapeHandler
                    oShapeHandler.ReProjectPoint(dX, dY, _currentKml.m_sfProjection, _currentKml._targetProjection)
                End If

                sX = dX.ToString(_nfi)
                sY = dY.ToString(_nfi)
                sTempString = sTempString & sX & "," & sY & " "
            Next
        End If
        Return sTempString
    End Function

    Private Sub PolygonGeoRss()


    End Sub

#Region "Style Methods"

    ''' <summary>
    ''' Writes the KML style for a point placemark, once per distinct symbol, then links pNode to it
    ''' by "#" plus the style ID. Centre points use a fixed ID and the configured point icon; other
    ''' points take their style from GetSymbol. With label rollover, separate "_On" and "_Off"
    ''' styles and a style map named by the plain ID are written, so the placemark's link works in
    ''' both cases.
    ''' </summary>
    Private Sub RegisterPointStyle(ByVal num As Integer, _
                                    ByRef pNode As XmlNode, _
                                    ByVal IsCenterpoint As Boolean)

        Dim bExists As Boolean
        Dim kps As KmlPolyStyle
        Dim pLabelLnoSty, pLabelOnSty As XmlNode
        Dim pPointOnOff As XmlNode
        Dim pStyle As XmlNode
        Dim sPointSize As String
        Dim sLabelSize As String
        Dim nfiLocal As System.Globalization.NumberFormatInfo
        ' The number format uses "." as the decimal separator, so sizes such as 1.5 are written as
        ' "1.5" whatever the user's culture.
        nfiLocal = (New System.Globalization.CultureInfo("en-US", False)).NumberFormat
        nfiLocal.NumberDecimalSeparator = "."

        ' The initial bExists only lasts for centre points; for other points GetSymbol replaces it
        ' with its own answer.
        If num = -2 Then
            bExists = False
        Else
            bExists = True
        End If
        If IsCenterpoint = True Then
            kps = New KmlPolyStyle()
            kps.ID = "shp_centerpoint"
            kps.IconPath = _currentKml.m_PointStyle
        Else
            kps = GetSymbol(num, bExists)
        End If

        'reset symbol flags
        If _currentKml.m_bPointChanged = True Then
            bExists = False
            _currentKml.m_bPointChanged = False
        End If
        If _currentKml.m_bLabelChanged = True Then
            bExists = False
            _currentKml.m_bLabelChanged = False
        End If

        ' Unless map symbology is used, the fill colour is blanked before the style nodes are
        ' written.
        If _currentKml.m_bUseMapSymbology = True Then
        Else
            kps.FillColor = ""
        End If

        If _currentKml.m_sRolloverColor = "FFFFFFFF" Then _currentKml.m_sRolloverColor = "" 'fix kml spec for white and no fill kml colors 
        ' sLabelSize comes from the rollover label size and is used in the "_On" style, while
        ' sPointSize comes from the normal label size and is used in the "_Off" or plain style.
        sLabelSize = _currentKml.m_LabelRolloverSize.ToString
        sPointSize = _currentKml.m_LabelSize.ToString

        ' When the style already exists, no node is written and only the link at the end is added.
        If bExists = True Then
        Else
            If _currentKml.m_bUseLabelRollover Then ' not a custom marker
                pLabelOnSty = m_KML.AddPointStyleNode(m_KML.GetDocumentNode, _
                                              (kps.ID & "_On"), _
                                              CStr(_currentKml.m_sRolloverColor), _
                                              _currentKml.m_RolloverSize.ToString(nfiLocal), _
                                              _currentKml.m_LabelRolloverColor, _
                                              _currentKml.m_RolloverPointStyle, _
                                             (sLabelSize))

                ApplyBalloonStyle(pLabelOnSty)

                pLabelLnoSty = m_KML.AddPointStyleNode(m_KML.GetDocumentNode, _
                                                       kps.ID & "_Off", _
                                                       kps.FillColor, _
                                                        _currentKml.m_PointSize.ToString(nfiLocal), _
                                                          _currentKml.m_LabelColor, _
                                                         kps.IconPath, _
                                                         sPointSize)

                ' The style map is written under the plain kps.ID and points to the "_Off" and
                ' "_On" styles, which is why the final AddStyleURL can use "#" plus kps.ID in both
                ' branches.
                pPointOnOff = m_KML.WriteLabelRollover(m_KML.GetDocumentNode, kps.ID, _
                                         "#" & kps.ID & "_Off", _
                                         "#" & kps.ID & "_On")

            Else ' is a custom icon
                pStyle = m_KML.AddPointStyleNode(m_KML.GetDocumentNode, _
                                                 kps.ID, _
                                                 kps.FillColor, _
                                                 _currentKml.m_PointSize.ToString(nfiLocal), _
                                                 _currentKml.m_LabelColor, _
                                                 kps.IconPath, _
                                                 sPointSize)
                ApplyBalloonStyle(pStyle)
            End If
        End If

        m_KML.AddStyleURL(pNode, "#" & kps.ID)

    End Sub

    ''' <summary>
    ''' Links a polygon placemark to its style, writing the style node only the first time its key
    ''' is seen. The fill flag is written as "1" or "0" from m_bFill, and the line and fill colours
    ''' and line width come from the shape's symbol.
    ''' </summary>
    Private Sub RegisterPolyStyle(ByVal num As Integer, ByRef pNode As XmlNode)
        Dim bExists As Boolean = False
        Dim pStyle As XmlNode
        Dim sFill As String
        Dim sKey As KmlPolyStyle
        ' GetSymbol sets bExists to True when an equal style was stored earlier and returns that
        ' style's ID, so identical shapes share one style node.
        sKey = GetSymbol(num, bExists)

        If bExists Then
        Else
            sFill = "0"
            If _currentKml.m_bFill Then sFill = "1"

            pStyle = m_KML.AddPolyStyle(m_KML.GetDocumentNode, _
                                         sKey.ID, _
                                         sKey.LineColor, _
                                         sKey.FillColor, _
                                         sKey.LineWidth, _
                                         sFill)
            ApplyBalloonStyle(pStyle)
        End If
        m_KML.AddStyleURL(pNode, "#" & sKey.ID)

    End Sub

    ''' <summary>
    ''' Returns a style object for use with KML output. 
    ''' </summary>
    ''' <param name="ShapeNum">Unique index of the shapein the shapefile.</param>
    ''' <param name="bExists">True if the style is a duplicate and exists. 
    ''' False if the style does not exist.</param>
    ''' <returns>A KmlPolyStyle Object.</returns>
    ''' <remarks>Can be used for both polygon and point style registration with kml.</remarks>
    Private Function GetSymbol(ByVal ShapeNum As Integer, _
                              ByRef bExists As Boolean) As KmlPolyStyle
        ' Always creates a new style ID through MakeID, then either swaps in the ID of an equal
        ' stored style (bExists True) or appends the new style to m_Styles (bExists False). With
        ' map symbols on, the layer's point image is also saved as a GIF once per image list ID.
        Dim bNew As Boolean
        Dim scFillColor As System.Drawing.Color
        Dim fOutlineWidth As Single

        Dim PointStyle As String = _currentKml.m_PointStyle
        ' Colours, outline width and point type come from the shape's display settings, indexed by
        ' the same shape number as the shapefile.
        Dim shp As MapWindow.Interfaces.Shape = _currentKml.m_shape(ShapeNum)
        '
        ' extract color and line width from shape
        scFillColor = shp.Color
        Dim scOutlineColor As System.Drawing.Color = shp.OutlineColor
        Dim myShapePointType As MapWinGIS.tkPointType
        myShapePointType = shp.PointType
        fOutlineWidth = shp.LineOrPointSize

        If _currentKml.m_bUseMapSymbols Then

            Dim NewPointSymbolPath As String
            Dim ImageFileName As String
            Dim GifName As String = ""
            Dim ListID As Long = 0

            Dim img As MapWinGIS.Image = Nothing
            ListID = 0

            ' With a user image list, the image chosen is the one whose ID is stored on the shape;
            ' otherwise the layer's single user point image is used and ListID stays 0.
            If _currentKml.m_layer.UserPointImageListCount > 0 Then
                ListID = shp.ShapePointImageListID
                img = _currentKml.m_layer.UserPointImageListItem(ListID)
            Else
                img = _currentKml.m_layer.UserPointType
            End If

            ' Images go into a folder named after the output path with ".kml" removed; for example
            ' "C:\out\map.kml" gives the folder "C:\out\map".
            ImageFileName = _currentKml.m_sFilePath
            ImageFileName = ImageFileName.Replace(".kml", "")

            If Directory.Exists(ImageFileName) = False Then
                Directory.CreateDirectory(ImageFileName)
            End If

            GifName = ListID.ToString & ".gif"
            NewPointSymbolPath = ImageFileName & "\" & GifName
            ' An existing GIF is not written again, so shapes sharing a list ID reuse one file.
            If Not System.IO.File.Exists(NewPointSymbolPath) Then
                img.Save(NewPointSymbolPath, False, MapWinGIS.ImageType.GIF_FILE, Nothing)
            End If

            PointStyle = NewPointSymbolPath


        End If

        ' The ID from MakeID is given to every new style, even one that turns out to be a
        ' duplicate, so the style counter also advances for duplicates.
        Dim KPS As KmlPolyStyle = New KmlPolyStyle(MakeID(), _
                                    _currentKml.m_Opacity, _
                                    scFillColor, _
                                    scOutlineColor, _
                                    fOutlineWidth, _
                                     PointStyle, _
                                     shp.DrawFill)

        Dim strResult As String

        strResult = CheckStyle(KPS.Key, bNew)

        If bNew = True Then
            bExists = True
            KPS.ID = strResult
            Return KPS
        ElseIf _currentKml.m_iArrayCount = 0 Then
            _currentKml.m_Styles.SetValue(KPS, 0)
            _currentKml.m_iArrayCount = _currentKml.m_iArrayCount + 1
        Else
            ReDim Preserve _currentKml.m_Styles(_currentKml.m_iArrayCount)
            _currentKml.m_Styles.SetValue(KPS, _currentKml.m_iArrayCount)
            _currentKml.m_iArrayCount = _currentKml.m_iArrayCount + 1
        End If

        bExists = False
        Return KPS
    End Function

    ''' <summary>
    ''' Looks for a stored style with the same key and returns its ID, with bExists set to True;
    ''' when none matches, an empty string and False come back.
    ''' </summary>
    Private Function CheckStyle(ByVal key As String, ByRef bExists As Boolean) As String
        Dim flag As Boolean = False
        Dim PS As KmlPolyStyle
        Dim sStyle As String = ""

        Try
            For Each PS In _currentKml.m_Styles
                If key = PS.Key Then
                    sStyle = PS.ID
                    flag = True
                    Exit For
                End If
            Next
        Catch
            sStyle = key
        End Try

        bExists = flag
        Return sStyle

    End Function

    ''' <summary>
    ''' Records style IDs in _styleId. On an empty list the ID is added and True is returned;
    ''' otherwise True means the ID was already there and False means it has just been added.
    ''' </summary>
    Private Function CheckStyleExists(ByVal styleId As String)
        'add a style ID to the list
        If _styleId.Count = 0 Then
            _styleId.Add(styleId)
            Return True
        End If

        Dim found As Boolean = False
        For i As Integer = 0 To _styleId.Count - 1
            If styleId = _styleId(i) Then
                found = True
                Exit For
            End If
        Next

        If Not found Then
            _styleId.Add(styleId)
        End If
        Return found
    End Function

    'Returns a unique ID for each style 
    Private Function MakeID() As String
        ' Each call returns "trb" plus the current _styleCount and then raises the counter by 2,
        ' so consecutive IDs differ by two, for example "trb4" followed by "trb6".
        Dim sTempID As String
        sTempID = "trb" & _styleCount.ToString
        _styleCount = _styleCount + 2
        Return sTempID
    End Function
#End Region


End Class
