' Turns the shapes of the current shapefile into KML placemarks for points, polylines and
' polygons, all written into one Document node added under m_KML.KmlNode. Each converter walks the
' features in some order (file order, the selection array or a sorted collection), reads name,
' description, snippet and folder values from the attribute table, builds a placemark, has an
' extract routine fill in its geometry, and registers a style. All of them read the shared
' _currentKml settings and write to m_iEvalFeatureCount, m_sErrorList and ProgressBar1. When
' folders are chosen by attribute, placemarks are collected with AddPlacemarkToFeatureFolder
' during the loop, and AttachFolders must run once after the loop and before Cleanup.
#Region "Option and Imports Statements"
Option Strict On

Imports MapWinGIS
Imports System.Xml
Imports MapWinGeoProc
Imports System.Globalization
#End Region

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

#Region "Conversion Functions"
    ''' <summary>
    ''' Exports every shape of the file as a point placemark in file order. The progress bar maximum
    ''' is the shape count, and the placemark id is the shape index as text, so shape 12 gets id
    ''' "12".
    ''' </summary>
    Private Sub WinMapPoint()

        Dim i As Integer
        Dim pNode As XmlNode
        Dim sName As String = ""
        Dim sDescription As String
        Dim pShp As MapWinGIS.Shape
        Dim sOrganizeByFolderAttribute As String
        Dim sSnippet As String = ""

        sDescription = ""
        sOrganizeByFolderAttribute = ""
        ProgressBar1.Visible = True
        ProgressBar1.Maximum = _currentKml.m_sf.NumShapes
        ProgressBar1.Minimum = 0
        i = 0
        ' Every placemark of this run goes under this one Document node, either directly or inside
        ' folders hung from it.
        pNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        ' The counter is reset for each run. Each exported feature adds one while the license is a
        ' demo, and the loop stops at 500.
        m_iEvalFeatureCount = 0
        For i = 0 To _currentKml.m_sf.NumShapes - 1
            pShp = _currentKml.m_sf.Shape(i)

            Dim pPointNode As XmlNode

            ' GetAttributeString(i) supplies the description only when attributes are wanted;
            ' otherwise the description stays empty.
            If _currentKml.m_bUseAttribute Then
                sDescription = GetAttributeString(i)
            Else
                sDescription = ""
            End If

            ' An index of -1 means no name field was chosen, so the placemark gets an empty name
            ' instead of a field lookup.
            If _currentKml.m_iFeatureNameIndex = -1 Then
                sName = ""
            Else
                sName = GetAttribute(_currentKml.m_iFeatureNameIndex, i)
            End If

            If _currentKml.m_iSnippetNameIndex = -1 Then
                sSnippet = ""
            Else
                sSnippet = GetAttribute(_currentKml.m_iSnippetNameIndex, i)
            End If

            ' Features whose folder value is empty are grouped in a folder called "No Value"
            ' rather than an unnamed one.
            If _currentKml.m_bOrganizeByFolderAttribute Then
                sOrganizeByFolderAttribute = GetAttribute(_currentKml.m_iFolderAttributeIndex, i)
                If sOrganizeByFolderAttribute.Length = 0 Then sOrganizeByFolderAttribute = "No Value"
            End If

            pPointNode = m_KML.CreatePlacemark(sName, sDescription, i.ToString, sSnippet, True, False)
            ' Geometry is added before the placemark is attached and styled, so later steps work
            ' on the finished node.
            Call ExtractPoint(pPointNode, pShp, i)

            If _currentKml.m_bOrganizeByFolderAttribute Then
                Call m_KML.AddPlacemarkToFeatureFolder(pPointNode, pNode, sOrganizeByFolderAttribute, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
            Else
                m_KML.AddPlacemark(pPointNode, pNode)
            End If

            ' The False argument marks a feature point; the centroid label code passes True in the
            ' same position.
            Call RegisterPointStyle(i, pPointNode, False)

            Call MoveProgressBar(ProgressBar1, (i + 1), _currentKml.m_sf.Filename, False)
            sDescription = ""
            sName = ""

            ' Without a valid license, a non-demo run stops after the first feature, while a demo
            ' run counts features and stops once 500 have been written.
            If m_bValidLicense = False Then
                If m_bLicenseIsDemo = False Then
                    Exit For
                Else
                    m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                    If m_iEvalFeatureCount = 500 Then
                        Exit For
                    End If
                End If
            End If

        Next

        ' Folders collected per attribute value are joined to the document only here, after every
        ' placemark is in place; without this call they would not appear in the output.
        If _currentKml.m_bOrganizeByFolderAttribute Then
            Me.m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        Call Cleanup()
        Return
    End Sub
    ''' <summary>
    ''' Writes one shape's vertices into the placemark. A single vertex becomes a Point directly
    ''' under the placemark, and several vertices become a MultiGeometry holding one Point each. The
    ''' altitude comes from GetHeightVal for the feature row, or from each vertex's Z when m_bUseZ
    ''' is set.
    ''' </summary>
    Private Sub ExtractPoint(ByRef pPointNode As XmlNode, ByRef pShape As MapWinGIS.Shape, ByRef iFieldIndex As Integer)
        Dim j As Integer
        Dim dHeightVal As Double
        'changed MapWinGIS 2.0.3a -- point structure lat/long values are double 
        Dim X, Y As Double
        Dim pPointElement As XmlNode
        Dim pMultiElement As XmlNode = Nothing
        Dim pCoord As MapWinGIS.Point
        Dim sCoordinateString As String = ""
        Dim iPointCount As Integer
        Dim sLon As String
        Dim sLat As String

        iPointCount = 0
        dHeightVal = GetHeightVal(iFieldIndex)

        ' Heights not flagged as metric are treated as feet and divided by 3.2808399, so 328.08399
        ' becomes 100.
        If _currentKml.m_bIsMetric = False Then dHeightVal = dHeightVal / 3.2808399

        ' The MultiGeometry is created once, before the loop, so all vertices share it.
        ' pMultiElement stays Nothing for single-vertex shapes, and that branch never reads it.
        If pShape.numPoints > 1 Then
            pMultiElement = m_KML.AddMultiGeometry(pPointNode)
        End If

        For j = 0 To pShape.numPoints - 1
            pCoord = pShape.Point(j)
            X = pCoord.x
            Y = pCoord.y

            ' X and Y are handed to ReProjectPoint along with the shapefile and target
            ' projections, and whatever values they hold afterwards are what gets written.
            If _currentKml.m_bReproject Then
                Dim pSHP2KML As New ShapeHandler2
                pSHP2KML.ReProjectPoint(X, Y, _currentKml.m_sfProjection, _currentKml._targetProjection)
            End If

            ' Formatting with _nfi instead of the thread culture keeps the number text independent
            ' of the machine's regional settings.
            sLon = X.ToString(_nfi)
            sLat = Y.ToString(_nfi)
            ' A per-vertex Z replaces the attribute height, with the same feet-to-metres division
            ' when the data is not metric.
            If _currentKml.m_bUseZ Then dHeightVal = pCoord.Z / If(_currentKml.m_bIsMetric, 1, 3.2808399)

            ' KML coordinates are written as lon,lat,alt; for example, X -122.5, Y 37.25 and
            ' height 100 give "-122.5,37.25,100 ".
            sCoordinateString = sCoordinateString & sLon & "," & sLat & "," & dHeightVal.ToString(_nfi) & " "
            If pShape.numPoints > 1 Then
                pPointElement = m_KML.AddPoint(pMultiElement, "", sCoordinateString, _currentKml.m_sExtrude, _currentKml.m_sTessellate, _currentKml.m_AltitudeMode)
            Else
                pPointElement = m_KML.AddPoint(pPointNode, "", sCoordinateString, _currentKml.m_sExtrude, _currentKml.m_sTessellate, _currentKml.m_AltitudeMode)
            End If
            ' Clearing the string after each Point keeps every Point to a single coordinate
            ' triple.
            sCoordinateString = ""

        Next

        iPointCount = iPointCount + 1
        Return
    End Sub

    ''' <summary>
    ''' Adds a separate label placemark at the polygon's centroid into the given folder. Its id is
    ''' the caller's id with "lbl" appended, so "4" becomes "4lbl" and stays distinct from the
    ''' polygon placemark with the same number.
    ''' </summary>
    Private Sub AddCentroidLabel(ByRef pFolderNode As XmlNode, ByVal pFeature As MapWinGIS.Shape, ByVal sFeatName As String, ByVal sDescription As String, ByVal sSnippet As String, ByVal featnum As Integer, ByVal id As String, ByVal totalFeats As Integer)
        Dim ptcount As Integer
        Dim sAlt As String
        Dim pCoord As MapWinGIS.Point
        Dim pPointElement As XmlNode
        Dim pPlacemark As XmlNode
        Dim dblCentroidLat As Double
        Dim dblCentroidLon As Double
        Dim pShp2kml As ShapeHandler2
        Dim sCoordinateString As String = ""
        Dim sLat As String = ""
        Dim sLon As String = ""
        ' The default altitude text "0" together with clampedToGround puts the label on the
        ' terrain when no height is requested.
        Dim sLatLonAlt As String = "0"

        sAlt = "clampedToGround"
        pShp2kml = New ShapeHandler2
        pCoord = New MapWinGIS.Point
        ' The centroid from MapWinGeoProc.Utils.Centroid is in the shapefile's own coordinates, so
        ' it is reprojected afterwards like any vertex.
        pCoord = MapWinGeoProc.Utils.Centroid(pFeature)
        dblCentroidLon = pCoord.x
        dblCentroidLat = pCoord.y

        If _currentKml.m_bReproject Then
            pShp2kml.ReProjectPoint(dblCentroidLon, dblCentroidLat, _currentKml.m_sfProjection, _currentKml._targetProjection)
        End If

        sLon = dblCentroidLon.ToString(_nfi)
        sLat = dblCentroidLat.ToString(_nfi)
        ' With centroid heights on, the label takes the feature's height value as returned by
        ' GetHeightVal and switches to relativeToGround, so the value is read as height above the
        ' terrain.
        If _currentKml.m_bCentroidsAtHeight Then
            Dim cZ As Double = GetHeightVal(featnum)
            sLatLonAlt = cZ.ToString(_nfi)
            sAlt = "relativeToGround"
        End If

        sCoordinateString = sCoordinateString & sLon & "," & sLat & "," & sLatLonAlt & " "
        id &= "lbl"
        pPlacemark = m_KML.CreatePlacemark(sFeatName, sDescription, id.ToString, sSnippet, True, False)

        ' The extrude and tessellate positions take fixed "0" and "1" here, not the layer's
        ' m_sExtrude and m_sTessellate.
        pPointElement = m_KML.AddPoint(pPlacemark, "", sCoordinateString, "0", "1", sAlt)

        m_KML.AddPlacemark(pPlacemark, pFolderNode)

        ' The caller passes its loop position as totalFeats, so the feature at position 0
        ' registers with -2 and every later one with 1. The True flag marks a centroid label for
        ' RegisterPointStyle.
        ptcount = 1
        If totalFeats = 0 Then ptcount = -2
        Call RegisterPointStyle(ptcount, pPlacemark, True)

        Return
    End Sub
    ''' <summary>
    ''' Uses the same centroid, reprojection and altitude steps as AddCentroidLabel, but adds the
    ''' Point straight under the given node with the caller's id, with no placemark, folder or style
    ''' of its own.
    ''' </summary>
    Private Sub CreateCentroidLabel(ByVal MultiGeom As XmlNode, ByVal pFeature As MapWinGIS.Shape, ByVal sFeatName As String, ByVal sDescription As String, ByVal sSnippet As String, ByVal featnum As Integer, ByVal id As String)
        Dim sAlt As String
        Dim pCoord As MapWinGIS.Point
        Dim pPointElement As XmlNode
        Dim dblCentroidLat As Double
        Dim dblCentroidLon As Double
        Dim pShp2kml As ShapeHandler2
        Dim sCoordinateString As String = ""
        Dim sLat As String = ""
        Dim sLon As String = ""
        Dim sLatLonAlt As String = "0"

        sAlt = "clampedToGround"
        pShp2kml = New ShapeHandler2
        pCoord = New MapWinGIS.Point
        pCoord = MapWinGeoProc.Utils.Centroid(pFeature)
        dblCentroidLon = pCoord.x
        dblCentroidLat = pCoord.y

        If _currentKml.m_bReproject Then
            pShp2kml.ReProjectPoint(dblCentroidLon, dblCentroidLat, _currentKml.m_sfProjection, _currentKml._targetProjection)
        End If

        sLon = dblCentroidLon.ToString(_nfi)
        sLat = dblCentroidLat.ToString(_nfi)
        If _currentKml.m_bCentroidsAtHeight Then
            Dim cZ As Double = GetHeightVal(featnum)
            sLatLonAlt = cZ.ToString(_nfi)
            sAlt = "relativeToGround"
        End If

        sCoordinateString = sCoordinateString & sLon & "," & sLat & "," & sLatLonAlt & " "
        pPointElement = m_KML.AddPoint(MultiGeom, id, sCoordinateString, "0", "1", sAlt)
    End Sub


    ''' <summary>
    ''' Exports only the shapes listed in m_iSelectionArray as line placemarks, optionally ordered
    ''' by name. The selection position drives the progress bar, while the shape index names the
    ''' placemark and selects its attributes.
    ''' </summary>
    Private Sub SelectedWinMapPolyline(ByVal sorted As Boolean)

        Dim i As Integer = 0
        Dim j As Integer
        Dim sOrganizeByFolderAttribute As String
        Dim pNode As XmlNode
        Dim sName As String = ""
        Dim pShp As MapWinGIS.Shape
        Dim sFID As String
        Dim sSnippet As String = ""

        sFID = ""
        sOrganizeByFolderAttribute = ""
        ProgressBar1.Visible = True
        ProgressBar1.Maximum = _currentKml.m_iSelectionArray.Length
        ProgressBar1.Minimum = 0

        pNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        ' When the button reads "Show All", the map is showing only the selection, so
        ' RestoreMainView is called before the export.
        If btnShowSelected.Text = "Show All" Then RestoreMainView()
        m_iEvalFeatureCount = 0
        If sorted = True Then
            ' Sorting rewrites m_iSelectionArray in place, so it must run before the loop reads
            ' it.
            Call SortSelected()
        End If

        ' i is the position in the selection; j, read from it, is the shape index used for
        ' geometry and attribute lookups.
        For i = 0 To _currentKml.m_iSelectionArray.Length - 1
            j = _currentKml.m_iSelectionArray(i)
            pShp = _currentKml.m_sf.Shape(j)
            ' Shapes with no vertices are skipped and logged in m_sErrorList, and they do not
            ' count toward the demo limit.
            If pShp.numPoints > 0 Then
                Dim pPolyLineNode As XmlNode
                If _currentKml.m_bUseAttribute Then
                    sFID = GetAttributeString(j)
                Else
                    sFID = ""
                End If

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sName = ""
                Else
                    sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnippet = ""
                Else
                    sSnippet = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
                End If

                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sOrganizeByFolderAttribute = GetAttribute(_currentKml.m_iFolderAttributeIndex, j)

                    If sOrganizeByFolderAttribute.Length = 0 Then sOrganizeByFolderAttribute = "No Value"
                End If

                ' An exception while building one feature is appended to m_sErrorList and the loop
                ' moves on; a placemark that failed before being attached is left out.
                Try
                    pPolyLineNode = m_KML.CreatePlacemark(sName, sFID, j.ToString, sSnippet, True, False)

                    Call ExtractPolylinePoints(pPolyLineNode, pShp, j)


                    If _currentKml.m_bOrganizeByFolderAttribute Then
                        Call m_KML.AddPlacemarkToFeatureFolder(pPolyLineNode, pNode, sOrganizeByFolderAttribute, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
                    Else
                        m_KML.AddPlacemark(pPolyLineNode, pNode)
                    End If

                    Call RegisterPolyStyle(j, pPolyLineNode)


                Catch ex As Exception
                    m_sErrorList = m_sErrorList & ex.Message & vbCr

                End Try

                ' Progress counts selection positions, matching the maximum set from the array
                ' length.
                Call MoveProgressBar(ProgressBar1, (i + 1), _currentKml.m_sf.Filename, False)
                sFID = ""
                sName = ""

                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo = False Then
                        Exit For
                    Else
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    End If
                End If
            Else
                m_sErrorList = m_sErrorList & "Shape number " & j.ToString & " skipped -- Zero Geometry" & vbCr
            End If
        Next

        If _currentKml.m_bOrganizeByFolderAttribute Then
            Me.m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        Call Cleanup()
        Return
    End Sub
#Region "Line Extraction"
    ''' <summary>
    ''' Exports every feature in the order held by m_cSortedCollection, which SortDataByFeature
    ''' fills first. The collection is read with 1-based indices, as VB collections are, and CInt
    ''' turns each item into a shape index.
    ''' </summary>
    Private Sub SortedWinMapPolyline()
        Dim j As Integer
        Call SortDataByFeature()
        Dim iCount As Integer
        Dim sOrganizeByFolderAttribute As String
        Dim pNode As XmlNode
        Dim sName As String = ""
        Dim pShp As MapWinGIS.Shape
        Dim sFID As String
        Dim sSnippet As String = ""

        sFID = ""
        sOrganizeByFolderAttribute = ""
        ProgressBar1.Visible = True
        ProgressBar1.Maximum = _currentKml.m_sf.NumShapes
        ProgressBar1.Minimum = 0
        pNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        ' As in the selection export, the show-selected view is left before writing.
        If btnShowSelected.Text = "Show All" Then RestoreMainView()
        m_iEvalFeatureCount = 0

        For iCount = 1 To _currentKml.m_cSortedCollection.Count
            j = CInt(_currentKml.m_cSortedCollection(iCount))
            pShp = _currentKml.m_sf.Shape(j)
            If pShp.numPoints > 0 Then
                Dim pPolyLineNode As XmlNode
                If _currentKml.m_bUseAttribute Then
                    sFID = GetAttributeString(j)
                Else
                    sFID = ""
                End If

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sName = ""
                Else
                    sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnippet = ""
                Else
                    sSnippet = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
                End If

                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sOrganizeByFolderAttribute = GetAttribute(_currentKml.m_iFolderAttributeIndex, j)
                    If sOrganizeByFolderAttribute.Length = 0 Then sOrganizeByFolderAttribute = "No Value"
                End If

                Try
                    pPolyLineNode = m_KML.CreatePlacemark(sName, sFID, j.ToString, sSnippet, True, False)

                    Call ExtractPolylinePoints(pPolyLineNode, pShp, j)


                    If _currentKml.m_bOrganizeByFolderAttribute Then
                        Call m_KML.AddPlacemarkToFeatureFolder(pPolyLineNode, pNode, sOrganizeByFolderAttribute, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
                    Else
                        m_KML.AddPlacemark(pPolyLineNode, pNode)
                    End If
                    Call RegisterPolyStyle(j, pPolyLineNode)
                Catch ex As Exception
                    m_sErrorList = m_sErrorList & ex.Message & vbCr
                End Try

                Call MoveProgressBar(ProgressBar1, (iCount + 1), _currentKml.m_sf.Filename, False)
                sFID = ""
                sName = ""
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo = False Then
                        Exit For
                    Else
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    End If
                End If
            Else
                m_sErrorList = m_sErrorList & "Shape number " & j.ToString & " skipped -- Zero Geometry" & vbCr
            End If

        Next

        ' Folders are attached only after the sorted loop ends, so placemarks keep their sorted
        ' order inside each folder as they were added.
        If _currentKml.m_bOrganizeByFolderAttribute Then
            Me.m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If

        Call Cleanup()

        Return
    End Sub
    ''' <summary>
    ''' Exports every polyline shape in file order. Zero-vertex shapes are logged and skipped, and
    ''' all other features follow the same name, snippet, folder and style steps as the sorted and
    ''' selection exports.
    ''' </summary>
    Private Sub WinMapPolyline()
        Dim j As Integer = 0
        Dim sOrganizeByFolderAttribute As String
        Dim pNode As XmlNode
        Dim sName As String = ""
        Dim pShp As MapWinGIS.Shape
        Dim sFID As String
        Dim sSnippet As String = ""

        sFID = ""
        sOrganizeByFolderAttribute = ""
        ProgressBar1.Visible = True
        ProgressBar1.Maximum = _currentKml.m_sf.NumShapes
        ProgressBar1.Minimum = 0
        pNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        m_iEvalFeatureCount = 0

        For j = 0 To _currentKml.m_sf.NumShapes - 1
            pShp = _currentKml.m_sf.Shape(j)
            If pShp.numPoints > 0 Then
                Dim pPolyLineNode As XmlNode
                If _currentKml.m_bUseAttribute Then
                    sFID = GetAttributeString(j)
                Else
                    sFID = ""
                End If

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sName = ""
                Else
                    sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
                End If
                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnippet = ""
                Else
                    sSnippet = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
                End If
                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sOrganizeByFolderAttribute = GetAttribute(_currentKml.m_iFolderAttributeIndex, j)
                    If sOrganizeByFolderAttribute.Length = 0 Then sOrganizeByFolderAttribute = "No Value"
                End If

                Try
                    pPolyLineNode = m_KML.CreatePlacemark(sName, sFID, j.ToString, sSnippet, True, False)
                    Call ExtractPolylinePoints(pPolyLineNode, pShp, j)
                    If _currentKml.m_bOrganizeByFolderAttribute Then
                        Call m_KML.AddPlacemarkToFeatureFolder(pPolyLineNode, pNode, sOrganizeByFolderAttribute, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
                    Else
                        m_KML.AddPlacemark(pPolyLineNode, pNode)
                    End If

                    Call RegisterPolyStyle(j, pPolyLineNode)
                Catch ex As Exception
                    m_sErrorList = m_sErrorList & ex.Message & vbCr
                End Try

                Call MoveProgressBar(ProgressBar1, (j + 1), _currentKml.m_sf.Filename, False)
                sFID = ""
                sName = ""
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo = False Then
                        Exit For
                    Else
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    End If
                End If
            Else
                m_sErrorList = m_sErrorList & "Shape number " & j.ToString & " skipped -- Zero Geometry" & vbCr
            End If
        Next

        If _currentKml.m_bOrganizeByFolderAttribute Then
            Me.m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        Call Cleanup()

        Return
    End Sub

    ''' <summary>
    ''' Fills a placemark with line geometry. Multipart shapes are converted by
    ''' ShapeHandler.MultiGeometryPoly, which returns one coordinate string per part, while
    ''' single-part shapes are built here vertex by vertex into one LineString.
    ''' </summary>
    Private Sub ExtractPolylinePoints(ByRef pPlacemark As XmlNode, ByRef pShape As MapWinGIS.Shape, ByVal iFieldIndex As Integer)
        Dim bMulti As Boolean
        Dim dAltVal As Double
        Dim j As Integer
        Dim pElement As XmlNode
        Dim p As MapWinGIS.IPoint
        Dim sCoordinateString As String = ""
        Dim sLat As String
        Dim sLon As String
        bMulti = False
        dAltVal = GetHeightVal(iFieldIndex)

        ' The same feet-to-metres rule as for points applies, so a non-metric height of 32.808399
        ' becomes 10.
        If _currentKml.m_bIsMetric = False Then dAltVal = dAltVal / 3.2808399
        If pShape.NumParts > 1 Then
            'multipart features like poly0 but treated like Polys.... shapefiles are funny!
            Dim m_ShpHandler As New LorvoBex.MapWinShapeHandler.ShapeHandler
            If _currentKml.m_bReproject Then
                'this simply sets the projection. the transform has to be done for each point.
                m_ShpHandler.SetProjectionInfo(_currentKml.m_sfProjection, _currentKml._targetProjection)
            End If
            Dim sKMLCollection As New System.Collections.Specialized.StringCollection
            ' The raw height is passed together with m_bIsMetric, so MultiGeometryPoly handles
            ' units on this path and the dAltVal computed above is not used here.
            sKMLCollection = m_ShpHandler.MultiGeometryPoly(pShape, GetHeightVal(iFieldIndex), _currentKml.m_bIsMetric)
            ' A MultiGeometry with one LineString per part is created only when two or more part
            ' strings come back; with one or none, nothing is added to the placemark before
            ' returning.
            If sKMLCollection.Count > 1 Then
                Dim multi As XmlNode = m_KML.AddMultiGeometry(pPlacemark)
                'each part will now be in a the string collection.
                Dim ls As XmlNode

                For j = 0 To sKMLCollection.Count - 1
                    sCoordinateString = sKMLCollection(j)
                    ls = m_KML.AddLineString(multi, "", sCoordinateString, _currentKml.m_sExtrude, _currentKml.m_sTessellate, _currentKml.m_AltitudeMode)
                    sCoordinateString = ""

                Next
            End If
            Return
        Else

            ' A single-part shape becomes one LineString whose vertices are joined in shape order,
            ' all at the same altitude unless the Z values are used.
            For j = 0 To pShape.numPoints - 1
                ' Each vertex is reprojected on its own before formatting, since only the
                ' projections, not a transformed shape, are available here.
                p = pShape.Point(j)
                Dim X, Y As Double
                X = p.x
                Y = p.y
                If _currentKml.m_bReproject Then
                    Dim pSHP2KML As New LorvoBex.MapWinShapeHandler.ShapeHandler
                    pSHP2KML.ReProjectPoint(X, Y, _currentKml.m_sfProjection, _currentKml._targetProjection)
                End If
                sLon = X.ToString(_nfi)
                sLat = Y.ToString(_nfi)
                If _currentKml.m_bUseZ Then dAltVal = p.Z / If(_currentKml.m_bIsMetric, 1, 3.2808399)
                ' Vertices accumulate space-separated in one string, so two vertices give "1,2,0
                ' 3,4,0 ", which becomes a single LineString after the loop.
                sCoordinateString = sCoordinateString & sLon & "," & sLat & "," & dAltVal.ToString(_nfi) & " "
            Next
            pElement = m_KML.AddLineString(pPlacemark, "", sCoordinateString, _currentKml.m_sExtrude, _currentKml.m_sTessellate, _currentKml.m_AltitudeMode)
            sCoordinateString = ""
        End If
        Return
    End Sub
#End Region
#Region "Polygon Extraction"
    ''' <summary>
    ''' Exports the selected polygons, optionally ordered by name, with optional centroid labels.
    ''' bFirstPolygon is set once before the loop and fixes the centroid mode for every feature:
    ''' when True, CreateCentroidLabel writes bare centroid Points, and when False, AddCentroidLabel
    ''' adds labelled placemarks to a "Labels" folder.
    ''' </summary>
    Private Sub SelectedWinMapPolygon(ByVal sorted As Boolean)
        Dim j As Integer
        Dim bFirstPolygon As Boolean
        Dim pResultLabelFolder As XmlNode = Nothing
        Dim pElementNode As XmlNode = Nothing
        Dim jj As Integer = 0
        Dim sName As String = ""
        Dim pPlacemark As XmlNode
        Dim pShp As MapWinGIS.Shape
        Dim sFID As String = ""
        Dim sFeatureNumber As String = ""
        Dim sOrganizeByFolderAttribute As String = ""
        Dim sSnippet As String = ""
        Dim bRetVal As Boolean
        bFirstPolygon = False

        ProgressBar1.Visible = True
        ProgressBar1.Maximum = _currentKml.m_iSelectionArray.Length
        ProgressBar1.Minimum = 0
        Dim pNode As XmlNode
        pNode = m_KML.AddDocument(m_KML.KmlNode, _currentKml.m_bDocOpen, _currentKml.m_bDocLocked, _currentKml.m_sKmlLayerName)
        m_iEvalFeatureCount = 0

        ' The centroid mode is chosen once. Multi-geometry mode needs no folder; otherwise the
        ' "Labels" folder is created under the document node before any feature is processed.
        If _currentKml.m_bCreateCentroids Then
            If _currentKml.m_bCentroidsAsMultiGeom Then
                bFirstPolygon = True
            Else
                'create a centroid layer and add each centroid to placemark folder.
                pResultLabelFolder = m_KML.AddFolder(m_KML.GetDocumentNode, "Labels", "", False)
            End If
        End If


        If btnShowSelected.Text = "Show All" Then RestoreMainView()
        If sorted Then Call SortSelected()

        For jj = 0 To _currentKml.m_iSelectionArray.Length - 1
            j = _currentKml.m_iSelectionArray(jj)
            pShp = _currentKml.m_sf.Shape(j)
            If pShp.numPoints > 0 Then
                If _currentKml.m_bUseAttribute Then
                    sFID = GetAttributeString(j)
                Else
                    sFID = ""
                End If

                If _currentKml.m_iFeatureNameIndex = -1 Then
                    sName = ""
                Else
                    sName = GetAttribute(_currentKml.m_iFeatureNameIndex, j)
                End If

                If _currentKml.m_iSnippetNameIndex = -1 Then
                    sSnippet = ""
                Else
                    sSnippet = GetAttribute(_currentKml.m_iSnippetNameIndex, j)
                End If

                If _currentKml.m_bOrganizeByFolderAttribute Then
                    sOrganizeByFolderAttribute = GetAttribute(_currentKml.m_iFolderAttributeIndex, j)

                    If sOrganizeByFolderAttribute.Length = 0 Then sOrganizeByFolderAttribute = "No Value"
                End If
                ' Unlike the line exports, the polygon placemark id is the position in the
                ' selection (jj), not the shape index, and the same text is reused as the centroid
                ' id.
                sFeatureNumber = jj.ToString()

                pPlacemark = m_KML.CreatePlacemark(sName, sFID, sFeatureNumber.ToString, sSnippet, True, False)
                Try
                    ' ExtractPolygons receives bFirstPolygon, and its result decides whether the
                    ' placemark is attached; the style is registered either way.
                    bRetVal = ExtractPolygons(pPlacemark, pShp, j, bFirstPolygon)
                    If bRetVal Then
                        If _currentKml.m_bOrganizeByFolderAttribute Then
                            Call m_KML.AddPlacemarkToFeatureFolder(pPlacemark, pNode, sOrganizeByFolderAttribute, _currentKml.m_bFolderOpen, _currentKml.m_bFolderLocked)
                        Else
                            m_KML.AddPlacemark(pPlacemark, pNode)
                        End If
                    End If
                    Call RegisterPolyStyle(j, pPlacemark)
                Catch ex As Exception
                    m_sErrorList = m_sErrorList & ex.Message & vbCr
                End Try
                If _currentKml.m_bCreateCentroids Then
                    Try
                        ' In multi-geometry mode the centroid Point is added to pNode, the
                        ' document node, rather than to the polygon's own placemark.
                        If bFirstPolygon Then
                            CreateCentroidLabel(pNode, pShp, sName, sFID, sSnippet, j, sFeatureNumber)
                        Else
                            AddCentroidLabel(pResultLabelFolder, pShp, sName, sFID, sSnippet, j, sFeatureNumber, jj)
                        End If
                    Catch ex As Exception
                        ' The centroid step has its own Try, so a failure there leaves the
                        ' already-written polygon in place and the loop continues.
                        m_sErrorList = m_sErrorList & "Error Creating centroid for at index " & j.ToString
                    End Try
                    sFID = ""
                End If

                Call MoveProgressBar(ProgressBar1, jj + 1, _currentKml.m_sf.Filename, False)

                sFID = ""
                sName = ""
                If m_bValidLicense = False Then
                    If m_bLicenseIsDemo = False Then
                        Exit For
                    Else
                        m_iEvalFeatureCount = m_iEvalFeatureCount + 1
                        If m_iEvalFeatureCount = 500 Then
                            Exit For
                        End If
                    End If
                End If
            Else
                m_sErrorList = m_sErrorList & "Shape number " & j.ToString & " skipped -- Zero Geometry" & vbCr
            End If

        Next

        If _currentKml.m_bOrganizeByFolderAttribute Then
            Me.m_KML.AttachFolders(_currentKml.m_bOrderFolders)
        End If
        ' Cleanup runs only after folders are attached, so every placemark is in the tree before
        ' the run is finished.
        Call Cleanup()
        Return
    End Sub
    ''' <summary>
    ''' Reorders m_iSelectionArray by each selected shape's feature-name attribute, in ascending
    ''' order. Values are compared as text, so "10" sorts before "9"; for example, shapes 7, 3 and 9
    ''' named "b", "a" and "c" become 3, 7, 9. It always returns True.
    ''' </summary>
    Private Function SortSelected() As Boolean
        Dim data As DataTable = New DataTable()
        Dim rowview As DataRowView
        Dim i As Integer
        Dim col1 As System.Data.DataColumn = New System.Data.DataColumn("num")
        col1.DataType = System.Type.GetType("System.Int32")
        data.Columns.Add(col1)

        Dim col2 As System.Data.DataColumn = New System.Data.DataColumn("value")
        col2.DataType = System.Type.GetType("System.String")
        data.Columns.Add(col2)
        Dim j As Integer
        Dim row As DataRow
        Dim sValue As String
        j = 0
        ' Each row pairs the shape index with its name value, so the index travels with the value
        ' through the sort.
        For j = 0 To _currentKml.m_iSelectionArray.Length - 1
            row = data.NewRow
            i = _currentKml.m_iSelectionArray(j)
            sValue = GetAttribute(_currentKml.m_iFeatureNameIndex, i)
            row(0) = i
            row(1) = sValue
            data.Rows.Add(row)
        Next

        Dim view As DataView = data.DefaultView
        ' Sorting the DataView leaves the table rows as they are, and the ordered rows are read
        ' back through the view.
        view.Sort = "value ASC"
        Dim iPointNumber As Integer
        Dim sSortFieldValue As String
        ' The array is cleared and refilled in place. The view holds one row per element, so every
        ' slot is written again and the length is unchanged.
        System.Array.Clear(_currentKml.m_iSelectionArray, 0, _currentKml.m_iSelectionArray.Length)

        For i = 0 To view.Count - 1
            rowview = view(i)
            iPointNumber = CInt(rowview.Row("num"))
            sSortFieldValue = CStr(rowview.Row("value"))
            _currentKml.m_iSelectionArray(i) = iPointNumber
        Next i

        data = Nothing
        view = Nothing

        Return True
    End Function


#End Region

#End Region

End Class
