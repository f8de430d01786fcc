' Reads a license file next to the executing assembly to report whether it is valid and which type
' or version it holds. It also works with the MapWindow view's selection: it selects shapefile
' shapes against the current view extents, copies the selected shape indices into an array before
' clearing the selection, and re-adds those indices later. The array filled by
' RecordSelectedShapesAndClear can be passed to RePopulateSelectedShapes to restore that
' selection. It also appends a KML styleUrl element pointing to a rollover label style.
Imports MapWinGIS

Friend Module Utilities
    Friend Function CheckLicense(ByRef licenseType As String) As Boolean
        Dim lcfPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
        Dim hasLicense As Boolean = False
        ' The license file sits next to the assembly. The replace is case-sensitive, so the path
        ' only changes if the file is named exactly LorvoBex.dll.
        lcfPath = lcfPath.Replace("LorvoBex.dll", "lorvobex.dat")
        Dim el As EncyptedLicense

        Try
            el = New EncyptedLicense(lcfPath, True)
            If el.HasValidLicense Then
                hasLicense = True
            Else
                hasLicense = False
            End If
        Catch ex As Exception
            MessageBox.Show("Error Setting License Information:" & "  " & ex.Message)
            Return False
        End Try

        ' licenseType is set only when the license object was built without an exception.
        licenseType = el.LicenseType
        Return hasLicense
    End Function

    Friend Function GetLorvoBexLicenseType() As EncyptedLicense.LorvoBexLicense
        Dim lcfPath As String = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
        Dim el As EncyptedLicense
        ' This default is what the function returns when building the license object throws.
        GetLorvoBexLicenseType = EncyptedLicense.LorvoBexLicense.Expired
        lcfPath = lcfPath.Replace("LorvoBex.dll", "lorvobex.dat")
        Try
            el = New EncyptedLicense(lcfPath, True)
            Return el.LicenseVersion
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Selected shapes by extents
    ''' </summary>
    ''' <param name="sf"></param>
    ''' <param name="result"></param>
    ''' <param name="include"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function SelectShapefileShapesByExtents(ByRef sf As Shapefile, ByRef result() As Integer, ByVal include As Boolean) As Boolean
        'Get new selection
        Dim ext As Extents = mPublics.g_MW.View.Extents
        Dim selected() As Integer = Nothing
        If include Then
            ' INCLUSION takes only shapes lying fully inside the view extents, while INTERSECTION
            ' also takes shapes that cross their edge. The tolerance is zero in both cases.
            SelectShapefileShapesByExtents = sf.SelectShapes(ext, 0, SelectMode.INCLUSION, selected)
        Else
            SelectShapefileShapesByExtents = sf.SelectShapes(ext, 0, SelectMode.INTERSECTION, selected)
        End If
        result = selected
    End Function

    ''' <summary>
    ''' Replace current selected array with result
    ''' </summary>
    ''' <param name="result"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RecordSelectedShapesAndClear(ByRef result() As Integer) As Boolean
        'Substitute selection as needed
        Dim resultCount As Integer = mPublics.g_MW.View.SelectedShapes.NumSelected
        ' With nothing selected, resultCount is 0, and ReDim result(-1) leaves an empty array.
        ReDim result(resultCount - 1)
        For i As Integer = 0 To resultCount - 1
            Dim shp As MapWindow.Interfaces.SelectedShape = mPublics.g_MW.View.SelectedShapes(i)
            result(i) = (shp.ShapeIndex)
        Next
        ' The indices are copied first, because SelectedShapes is read by position and clearing
        ' would empty it.
        mPublics.g_MW.View.ClearSelectedShapes()
    End Function


    Friend Sub RePopulateSelectedShapes(ByVal result() As Integer)
        Dim i As Integer = Nothing
        Dim j As Integer = Nothing
        ' result must not be Nothing, because reading its Length would then throw.
        For i = 0 To result.Length - 1
            mPublics.g_MW.View.SelectedShapes.AddByIndex(result(i), System.Drawing.Color.Yellow)
        Next
    End Sub

    Public Function RegisterRollOverUrl(ByRef pKmlDoc As System.Xml.XmlDocument, ByRef pXmlNode As System.Xml.XmlNode) As System.Xml.XmlNode
        Dim pLabelCoord As System.Xml.XmlNode

        pLabelCoord = pKmlDoc.CreateNode(Xml.XmlNodeType.Element, "styleUrl", "")
        ' AppendChild returns the appended node, so the caller receives the element that now sits
        ' under pXmlNode.
        pLabelCoord = pXmlNode.AppendChild(pLabelCoord)
        pLabelCoord.InnerText = "#labelRollover"
        Return pLabelCoord
    End Function
End Module
