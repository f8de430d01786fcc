Imports MapWinGIS
Imports MapWindow
Imports MapWinGeoProc

''' <summary>
''' Turns MapWinGIS polygon shapes into KmlPolygonCollection objects. Points can be reprojected,
''' heights are turned into meters, and warnings build up in Errors across calls.
''' </summary>
Friend Class ShapeHandler2
    Private srcProj As String = Nothing
    Private destProj As String = Nothing
    Private reproject As Boolean = False
    Private mErrors As String = ""
    Private mShapeNum As Integer = 0

#Region "Public Methods"

    ''' <summary>
    ''' Handles reprojection of clicked shapes to shape file projection or another specified projection
    ''' </summary>
    ''' <param name="srcP"></param>
    ''' <param name="destP"></param>
    ''' <remarks></remarks>
    Friend Sub SetProjectionInfo(ByVal srcP As String, ByVal destP As String)
        srcProj = srcP
        destProj = destP
        ' Once set, every later GetPolygonCollection call reprojects. Nothing here switches it
        ' back off.
        reproject = True
    End Sub
    Friend Sub ReProjectPoint(ByRef x As Double, ByRef y As Double)
        ' Uses the projections stored by SetProjectionInfo, so call that first.
        SpatialReference.ProjectPoint(x, y, srcProj, destProj)
    End Sub
    Friend Sub ReProjectPoint(ByRef x As Double, ByRef y As Double, ByVal srcProjection As String, ByVal destProjection As String)
        SpatialReference.ProjectPoint(x, y, srcProjection, destProjection)
    End Sub


    ''' <summary>
    ''' Return errors as string
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Errors() As String
        Get
            Return mErrors
        End Get
    End Property

    ''' <summary>
    ''' Creates KMLPolygonCollection from Shape
    ''' </summary>
    ''' <param name="shp"></param>
    ''' <returns></returns>
    ''' <remarks>This method handles conversion of any kind of polygon shape to a Google Earth compatible KmlPolygonCollection. It also checks winding order for multipart shapes</remarks>
    Friend Function GetPolygonCollection(ByVal shp As Shape, ByVal height As Double, ByVal IsMetric As Boolean, ByRef ZeroHeight As Boolean) As KmlPolygonCollection
        Dim numpts As Integer
        Dim begIndex As Integer, endIndex As Integer
        Dim i As Integer
        Dim nfi As System.Globalization.NumberFormatInfo

        ' Fixes "." as the decimal separator whatever the user's culture is.
        nfi = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        nfi.NumberDecimalSeparator = "."

        GetPolygonCollection = New KmlPolygonCollection
        numpts = shp.numPoints
        Dim NumParts As Integer = shp.NumParts

        Dim Reprojectpoly As Boolean
        Dim newRing As KmlRing

        Dim pLng As Double = 0.0
        Dim pLat As Double = 0.0
        Dim pHeight As Double = 0.0
        Dim currPoly As String = ""
        Dim partNum As Integer = 0
        Dim feature As New KmlPolygonCollection
        Dim newPoly As New KmlPolygon
        Reprojectpoly = reproject


        'Handle multi-parts here
        ZeroHeight = False

        ' Each part becomes one ring. A hole attaches to the polygon made for the most recent
        ' outer part, so holes must come after their outer ring.
        For partNum = 0 To NumParts - 1
            begIndex = Utils.GetPartBounds(shp, partNum).begPoint
            endIndex = Utils.GetPartBounds(shp, partNum).endPoint

            'Always start a new ring
            newRing = New KmlRing

            'Extract each part
            For i = begIndex To endIndex
                Dim shapePoint As New MapWinGIS.Point
                shapePoint = shp.Point(i)
                pLng = shapePoint.x
                pLat = shapePoint.y

                'Handle reprojection conditions (projection or vert units)
                If Reprojectpoly Then
                    ReProjectPoint(pLng, pLat)
                End If

                'If end of part, copy z value from beginning point to close ring.  Number coming out of point.z appears changed
                If i = endIndex Then
                    ' The closing point takes the first point's Z, so the ring starts and ends
                    ' at the same height.
                    shapePoint.Z = shp.Point(begIndex).Z
                End If

                'If height is negative use the z value of the point
                If height < 0 Then
                    pHeight = shapePoint.Z
                Else
                    pHeight = height
                End If

                If Not IsMetric Then
                    ' Feet to meters, e.g. 100 / 3.2808399 = 30.48.
                    pHeight = pHeight / 3.2808399 'Convert height to meters
                End If

                'Set flag
                If pHeight > 0 Then
                    ZeroHeight = True
                End If

                Dim p As New KmlPoint
                p.X = pLng
                p.Y = pLat
                p.Z = pHeight

                newRing.Ring.Add(p)
            Next

            'Polygon Handling Code
            Dim CheckSelection As Boolean = True
            ' False means the ring runs clockwise with Y pointing north, so it becomes a new
            ' outer polygon. True (counter-clockwise) makes it a hole of the current polygon.
            If Not CheckWindingOrder(newRing) Then
                newPoly = New KmlPolygon
                newPoly.OuterRing = newRing
                GetPolygonCollection.KmlPolygon.Add(newPoly)
            Else
                ' A single-part shape, or a first part, has no outer ring to hold a hole. It is
                ' kept as an outer ring and logged instead.
                If NumParts = 1 OrElse partNum = 0 Then
                    newPoly = New KmlPolygon
                    newPoly.OuterRing = newRing
                    GetPolygonCollection.KmlPolygon.Add(newPoly)
                    mErrors = mErrors & "Incorrect winding order for feature " & mShapeNum.ToString & Environment.NewLine
                Else
                    newPoly.InnerRing.Add(newRing)
                End If
            End If


        Next
        ' Counts calls, so the error messages name features in the order they were converted.
        mShapeNum += 1
    End Function

#End Region
#Region "Windings Functions"

    ''' <summary>
    ''' Given a ring polygon check its winding order
    ''' </summary>
    ''' <param name="ring"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CheckWindingOrder(ByVal ring As KmlRing) As Boolean
        ' Finds the lowest point, breaking ties by lowest X. The turn at that extreme vertex
        ' gives the winding of the whole ring, whatever the size of the coordinates.
        Dim npointX As Double
        Dim npointY As Double
        Dim start As Integer = 1

        Dim minx As Double = Double.MaxValue
        Dim miny As Double = Double.MaxValue
        Dim locpt As Integer = 0
        Dim pt As Integer = 0
        Dim index As Integer = 0
        Dim p As KmlPoint

        For pt = 0 To ring.Ring.Count - 1
            p = ring.Ring.Item(pt)
            npointX = p.X
            npointY = p.Y
            If npointY < miny Then
                miny = npointY
                minx = npointX
                index = locpt
            ElseIf npointY = miny Then
                If npointX < minx Then
                    minx = npointX
                    index = locpt
                End If
            End If
            locpt += 1
        Next

        Dim sense As Boolean = ClockWise(ring, index)
        Return sense
    End Function


    ''' <summary>
    ''' Return true if ring is clockWise
    ''' </summary>
    ''' <param name="ring"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ClockWise(ByVal ring As KmlRing, ByVal index As Integer) As Boolean
        Dim APnt As Integer
        Dim ZPnt As Integer

        ' The ring is closed, so the last point repeats the first. At either end, the previous
        ' distinct point is Count-2 and the next is 1. This needs at least 3 points.
        Select Case index
            Case 0
                APnt = ring.Ring.Count - 2
                ZPnt = 1
            Case ring.Ring.Count - 1
                APnt = ring.Ring.Count - 2
                ZPnt = 1
            Case Else
                APnt = index - 1
                ZPnt = index + 1
        End Select
        Dim p As KmlPoint = ring.Ring.Item(index)
        Dim pZeroX As Double = p.X
        Dim pZeroY As Double = p.Y
        p = ring.Ring.Item(APnt)
        Dim pAX As Double = p.X
        Dim pAY As Double = p.Y
        p = ring.Ring.Item(ZPnt)
        Dim pZX As Double = p.X
        Dim pZY As Double = p.Y

        Dim dx1 As Double = pAX - pZeroX
        Dim dy1 As Double = pAY - pZeroY
        Dim dx2 As Double = pZX - pZeroX
        Dim dy2 As Double = pZY - pZeroY

        ' Cross product of (previous - corner) and (next - corner). For ring
        ' (0,0),(1,0),(1,1),(0,1),(0,0): corner (0,0), previous (0,1), next (1,0), giving 0*0
        ' - 1*1 = -1, so it returns True. The reverse order gives +1, so it returns False.
        Dim crossProduct As Double = dx1 * dy2 - dx2 * dy1

        If crossProduct < 0 Then
            Return True
        Else
            Return False
        End If

    End Function


#End Region
End Class

#Region "Classes"
''' <summary>
''' KmlPolygonCollection class represents multi polygon/multi part polygon classes.  MultiParts are exploded into
''' multi polygon collections with holes.  The class structure follows representation in GeoRss
''' </summary>
''' <remarks></remarks>
Friend Class KmlPolygonCollection
    Friend KmlPolygon As New System.Collections.Generic.List(Of KmlPolygon)
End Class


''' <summary>
''' One outer ring plus zero or more holes.
''' </summary>
Friend Class KmlPolygon
    Friend OuterRing As KmlRing
    Friend InnerRing As New System.Collections.Generic.List(Of KmlRing)
End Class

Friend Class KmlRing
    Friend Ring As New System.Collections.Generic.List(Of KmlPoint)


    ''' <summary>
    ''' Writes "x,y,z " per point, e.g. "12.5,41.9,30 ", with a trailing space. Points are
    ''' written in reverse of the stored order, so every ring's winding flips on output.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim nfi As System.Globalization.NumberFormatInfo
        nfi = New System.Globalization.CultureInfo("en-US", False).NumberFormat
        nfi.NumberDecimalSeparator = "."

        Dim polyString As New System.Text.StringBuilder
        Dim hString As String = ""
        Dim vString As String = ""
        Dim zeroStr As String = ""
        Dim sPnt As KmlPoint

        For i As Integer = Ring.Count - 1 To 0 Step -1
            sPnt = Ring.Item(i)
            hString = sPnt.X.ToString(nfi)
            vString = sPnt.Y.ToString(nfi)
            zeroStr = sPnt.Z.ToString(nfi)

            polyString.Append(hString)
            polyString.Append(",")
            polyString.Append(vString)
            polyString.Append(",")
            polyString.Append(zeroStr)
            polyString.Append(" ")
        Next
        Return polyString.ToString
    End Function
End Class

''' <summary>
''' X is longitude and Y is latitude after any reprojection. Z is in meters.
''' </summary>
Friend Class KmlPoint
    Friend X As Double
    Friend Y As Double
    Friend Z As Double
End Class

#End Region
