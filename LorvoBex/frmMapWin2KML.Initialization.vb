' Sets up the shapefile-to-KML conversion form and supplies helpers used while converting.
' Initialize starts a new conversion record in _currentKml, checks the license, loads balloon
' templates and the point icon, and reads the layer's shapefile, size and projection. It then
' shapes the controls by geometry type and field list. Later methods read that shared _currentKml
' state: RecordCheckedNodes fills parallel name and index lists that GetAttributeString turns into
' balloon HTML, and GetHeightVal, GetAttribute and GetNumAttribute read per-row shapefile values.
' The altitude controls are kept consistent by Toggle3DOptions and the radio handlers.
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Path
Imports System.xml
Imports System.Reflection
Imports Microsoft.Win32
Imports Shp2EIconManager
Imports System.XML.XmlNode

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The table is loaded only once per conversion record; m_bWasSorted remembers that, so
    ''' repeated sorts reuse the loaded table.
    ''' </summary>
    Private Sub SortDataByFeature()
        If Not _currentKml.m_bWasSorted Then
            LoadTable()
        End If
        ' The sort column is the feature-name field index plus one, so field 0 sorts column 1.
        Sort_Ascending(_currentKml.m_iFeatureNameIndex + 1)
        _currentKml.m_bWasSorted = True
    End Sub

#Region "License Info"
    ''' <summary>
    ''' Reads the license file beside the assembly and records the outcome in m_bValidLicense and
    ''' m_sLicenseInfo. It returns True only for a valid license. Any exception while reading marks
    ''' the license as "missing", which CheckLicense does not treat as evaluation or expired.
    ''' </summary>
    Private Function SetLicenseInfo() As Boolean
        Dim sPath As String = Assembly.GetExecutingAssembly.Location.ToString
        ' The licence file is expected beside the assembly. Replace matches "LorvoBex.dll"
        ' case-sensitively.
        sPath = sPath.Replace("LorvoBex.dll", "lorvobex.dat")
        Try
            Dim lic As New EncyptedLicense(sPath)
            ' Both branches copy LicenseType into m_sLicenseInfo, so CheckLicense can still tell
            ' "Evaluation" or "Expired" apart when the license is not valid.
            If lic.HasValidLicense Then
                m_bValidLicense = True
                m_sLicenseInfo = lic.LicenseType
                Return True
            Else
                m_bValidLicense = False
                m_sLicenseInfo = lic.LicenseType
                If lic.InvalidErrorType = EncyptedLicense.InvalidError.ComputerNameChanged Then
                    m_bValidLicense = False
                    m_sLicenseInfo = lic.LicenseType
                    windows.forms.messagebox.show("It appears that his computer is different than the one this license was created for." + vbNewLine + "Send a request to info@licensing.example if you need to move your license to a different computer.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Clearing this flag stops LicenseAlert from showing the registration dialog
                    ' for the rest of the session.
                    _computerNameValid = False
                End If
                Return False
            End If
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error Setting License Information:  " + ex.Message)
            m_bValidLicense = False
            m_sLicenseInfo = "missing"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shows the registration dialog modally, but only while the computer-name check has not
    ''' failed. The demo flag is passed in before SetInfo so the dialog can fill itself for the
    ''' right mode.
    ''' </summary>
    Private Sub LicenseAlert()
        If _computerNameValid Then
            Dim LicenseAlertForm As New frmRegisterInfo
            LicenseAlertForm.IsDemo = m_bLicenseIsDemo
            LicenseAlertForm.SetInfo()
            LicenseAlertForm.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the .prj file beside the shapefile and returns its whole text, or "" when no
    ''' such file exists. For example, m_sfPath "C:\data\" and m_sfName "roads" read
    ''' "C:\data\roads.prj".
    ''' </summary>
    Private Function GetProjectionFromDisk() As String
        Dim sPrjFilePath As String
        sPrjFilePath = _currentKml.m_sfPath & _currentKml.m_sfName & ".prj"
        If Not File.Exists(sPrjFilePath) Then
            Return ""
        Else
            Dim oReader As New StreamReader(sPrjFilePath)
            Dim sLine As String
            sLine = oReader.ReadToEnd
            oReader.Close()
            Return sLine
        End If
    End Function

    ''' <summary>
    ''' Sets the form title and demo flags from the license state, giving the user chances to
    ''' register in between.
    ''' </summary>
    Private Sub CheckLicense()
        ' Check License 
        If Not SetLicenseInfo() Then
            LicenseAlert()
        End If
        ' The license is read again after the dialog, so a registration entered there takes effect
        ' at once.
        SetLicenseInfo()

        ' An evaluation license forces demo mode, offers the dialog once more, and re-reads the
        ' license. The title returns to the plain name only if the license type changed.
        If m_sLicenseInfo = "Evaluation" Then
            Text = "LorvoBex Evaluation"
            m_bValidLicense = False
            m_bLicenseIsDemo = True
            LicenseAlert()    ' allow them to Evaluation again (become 'registered')
            SetLicenseInfo()
            If m_sLicenseInfo = "Evaluation" Then
                Text = "LorvoBex Evaluation"
                m_bValidLicense = False
                m_bLicenseIsDemo = True
            Else
                Me.Text = "LorvoBex"
            End If
        End If
        If m_sLicenseInfo = "Expired" Then
            Text = "LorvoBex Expired"
        End If
    End Sub

    ''' <summary>
    ''' Accepts only the nine multiples of 50 from 50 to 450. For example, 100 gives True, while 75
    ''' and 500 give False.
    ''' </summary>
    Private Function CheckNumForLicense(ByVal num As Integer) As Boolean
        Dim IsGood As Boolean = False
        If num = 50 Or num = 100 Or num = 150 Or num = 200 Or num = 250 Or num = 300 Or num = 350 Or num = 400 Or num = 450 Then
            IsGood = True
        End If
        Return IsGood
    End Function
#End Region

#Region "Form Initialization"
    ''' <summary>
    ''' Called when user selects Shape2KML form from plugin
    ''' </summary>
    Public Sub Initialize(ByRef Layer As MapWindow.Interfaces.Layer, ByVal OwnerForm As System.Windows.Forms.Form)
        ' Reset variables:
        _currentKml = New kmlUtil
        ' Each call appends a fresh conversion record, and _currentKml points to the newest one
        ' for everything below.
        _kmlConversions.Add(_currentKml)
        CheckLicense()
        ' Forces a period as the decimal separator so numbers written through _nfi do not depend
        ' on the user's culture.
        _nfi.NumberDecimalSeparator = "."
        ' fill balloon template picker
        ListBalloonTemplates()
        ' Set defaults for balloon template 
        LoadBalloonDefaults()

        Dim imgDirectory As String
        ' The icon folder sits under the host executable's directory, not under the assembly's
        ' directory.
        Dim sf As String = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
        sf = sf & "\Plugins\lorvobex\GEIcons"
        imgDirectory = sf

        ' get the pushpin images up there
        Try
            ' The same default pushpin is used for normal and rollover styles. Both buttons share
            ' one Bitmap instance.
            m_oNamedImage = New Shp2EIconManager.BitmapViewer.NamedImage("ylw-pushpin.png", imgDirectory & "\pushpin", "http://maps.google.com/mapfiles/kml/pushpin", PictureSelectedEventArgs.iconType.Image)
            m_oNamedRolloverImage = New Shp2EIconManager.BitmapViewer.NamedImage("ylw-pushpin.png", imgDirectory & "\pushpin", "http://maps.google.com/mapfiles/kml/pushpin", PictureSelectedEventArgs.iconType.Image)
            Dim img As Bitmap = New Bitmap(m_oNamedImage.FullName)
            btnPointGraphic.BackgroundImage = img
            btnPointRolloverGraphic.BackgroundImage = img
        Catch ex As Exception
            ' A second attempt is made if the icon folder cannot be used. Any failure there is
            ' ignored, leaving the buttons without a background image.
            Try
                Dim oPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location.ToString
                imgDirectory = CStr(oPath = oPath.Replace("LorvoBex.dll", "Resources" & "\" & "ylw-pushpin.png"))
                m_oNamedImage = New Shp2EIconManager.BitmapViewer.NamedImage("ylw-pushpin.png", imgDirectory & "\pushpin", "http://maps.google.com/mapfiles/kml/pushpin", PictureSelectedEventArgs.iconType.Image)
                m_oNamedRolloverImage = New Shp2EIconManager.BitmapViewer.NamedImage("ylw-pushpin.png", imgDirectory & "\pushpin", "http://maps.google.com/mapfiles/kml/pushpin", PictureSelectedEventArgs.iconType.Image)
                Dim img As Bitmap = New Bitmap(m_oNamedImage.FullName)
                btnPointGraphic.BackgroundImage = img
                btnPointRolloverGraphic.BackgroundImage = img
            Catch ex2 As Exception
            End Try
        End Try

        ' Layer.GetObject must be a MapWinGIS Shapefile. Everything below reads from
        ' _currentKml.m_sf.
        _currentKml.m_sf = CType(Layer.GetObject, MapWinGIS.Shapefile)
        _currentKml.m_layer = Layer
        _currentKml.m_shape = Layer.Shapes
        ' initialize text boxes with defaults
        _currentKml.m_sfName = IO.Path.GetFileNameWithoutExtension(_currentKml.m_sf.Filename)
        ' The directory is found by removing the file name from the full path, which keeps the
        ' trailing separator. For example, "C:\data\roads.shp" becomes "C:\data\", so
        ' GetProjectionFromDisk can append the name and ".prj" directly.
        _currentKml.m_sfPath = _currentKml.m_sf.Filename.Replace(IO.Path.GetFileName(_currentKml.m_sf.Filename), "")
        ' Must follow the assignment of m_sf, because GetFileSize measures m_sf.Filename.
        GetFileSize()
        _currentKml.m_sfProjection = _currentKml.m_sf.Projection
        txtProjection.Text = _currentKml.m_sfProjection
        Dim sngTransparency As Single
        ' The layer transparency is shown as a percentage. For example, 0.5 shows as "50".
        sngTransparency = Layer.ShapeLayerFillTransparency * 100
        txtOpacity.Text = sngTransparency.ToString
        chkFillPolygons.Checked = Layer.DrawFill

        Dim sPrjText As String
        ' Only a blank projection on the layer triggers the .prj fallback. If that also yields
        ' nothing, the user is alerted and the projection stays blank.
        If Trim(_currentKml.m_sfProjection) = "" Then
            sPrjText = GetProjectionFromDisk()
            If sPrjText = "" Then
                RaiseAlert()
            Else
                _currentKml.m_sfProjection = sPrjText
                txtProjection.Text = _currentKml.m_sfProjection
            End If
        End If
        txtKmlLayerName.Text = _currentKml.m_sfName
        _currentKml.m_owner = OwnerForm
        _currentKml.m_Height = 0
        _currentKml.m_bLinkLoaded = False
        _currentKml.m_sLinkPath = ""

        ' All six point and multipoint variants are treated as "Point". This branch enables the
        ' point style controls and fills their sizes from the conversion record's defaults.
        If _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_MULTIPOINT Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_MULTIPOINTZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_MULTIPOINTM Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POINT Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POINTZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POINTM Then
            _currentKml.m_sShapeType = "Point"
            TabPage3.Visible = True
            grpPointOptions.Enabled = True
            chkFillPolygons.Enabled = False
            chkCreateCentroid.Enabled = False
            btnPointGraphic.Visible = True
            txtSize.Text = _currentKml.m_PointSize.ToString
            txtLabelSize.Text = _currentKml.m_LabelSize.ToString
            txtLabelRolloverSize.Text = _currentKml.m_LabelRolloverSize.ToString
            txtRollOverSize.Text = _currentKml.m_RolloverSize.ToString
            btnRolloverColor.BackColor = Color.White
            txtLabelSize.Visible = True
            Label5.Visible = True
            btnLabelColor.Visible = True
            txtSize.Visible = True
            lblSelectedPointStyle.Visible = True
            lblLabelSize.Visible = True
            lblTextSize.Visible = True
            chkUseMapSymbols.Visible = False

        Else
            btnPointGraphic.Visible = False
            chkUseMapColors.Visible = False
            chkUseMapSymbols.Visible = False
            chkRollOver.Visible = False
            grpPointOptions.Visible = True
        End If

        ' Polygons are the only type that enables centroid creation. Their point options group
        ' stays visible.
        If _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYGON Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYGONZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYGONM Then
            chkCreateCentroid.Enabled = True
            chkFillPolygons.Enabled = True
            chkRollOver.Visible = False
            grpPointOptions.Visible = True
        End If


        ' Polylines allow fill but hide the point options group entirely.
        If _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYLINE Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYLINEZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYLINEM Then
            chkCreateCentroid.Enabled = False
            chkFillPolygons.Enabled = True
            chkRollOver.Visible = False
            grpPointOptions.Visible = False
        End If

        ' Only the Z variants carry usable heights. M and plain types set m_bNoZs, which
        ' Toggle3DOptions later checks before re-enabling the Z-values radio.
        If _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_MULTIPOINTZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POINTZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYGONZ Or _
            _currentKml.m_sf.ShapefileType = MapWinGIS.ShpfileType.SHP_POLYLINEZ Then
            _currentKml.m_bNoZs = False
        Else
            rdoZVals.Enabled = False
            _currentKml.m_bNoZs = True
        End If

        ' // initialize attribute options
        cboAltitudeAttributeField.Items.Add("")
        ' Loop through fields and add appropriate column names to respective controls.
        Dim x As Integer
        Dim Field As MapWinGIS.IField
        For x = 0 To _currentKml.m_sf.NumFields - 1
            Field = _currentKml.m_sf.Field(x)
            ' Only double and integer fields can supply a height, so string and other fields are
            ' left out of the altitude list.
            If Field.Type = MapWinGIS.FieldType.DOUBLE_FIELD Or _currentKml.m_sf.Field(x).Type = MapWinGIS.FieldType.INTEGER_FIELD Then
                ' The SHAPE check is case-insensitive through UCase, so "Shape" and "shape" are
                ' skipped too.
                If UCase(Field.Name) <> "SHAPE" Then ' don't include shape field
                    cboAltitudeAttributeField.Items.Add(Field.Name)
                End If
            End If
        Next

        ' // add blanks for feature and attribute selection
        cboFeatureName.Items.Add("")
        cboSnippet.Items.Add("")
        cboFolderField.Items.Add("")
        ' Loop through fields and add appropriate column names to respective controls.
        For x = 0 To _currentKml.m_sf.NumFields - 1
            Field = _currentKml.m_sf.Field(x)
            If UCase(Field.Name) <> "SHAPE" Then ' don't include shape field
                cboFeatureName.Items.Add(Field.Name)
                cboSnippet.Items.Add(Field.Name)
                cboFolderField.Items.Add(Field.Name)
                tvAttributes.Nodes.Add(Field.Name)
            End If
        Next

        ' // initialize combos on form
        cboUnits.Items.Add("meters")
        cboUnits.Items.Add("feet")
        cboUnits.Text = "meters"
        ' The placeholder text is not a list item, so it shows until the user picks a real field.
        cboFeatureName.Text = "--Select Attribute--"
        cboSnippet.Text = "--Select Attribute--"
        cboFolderField.Text = "--Select Attribute--"
        cboAltitudeAttributeField.Text = "--Select Attribute--"

    End Sub

    ''' <summary>
    ''' Converts the shapefile's byte length to megabytes (bytes / 1024 / 1024) and keeps the result
    ''' in _fileSize. It warns in rising bands above 10 MB. For example, 12,582,912 bytes gives 12
    ''' MB, which falls in the first band.
    ''' </summary>
    Private Sub GetFileSize()
        Dim oFi As FileInfo
        oFi = New FileInfo(_currentKml.m_sf.Filename)
        Dim lngBytes As Double
        lngBytes = oFi.Length
        Dim dblKB As Double
        dblKB = lngBytes / 1024
        Dim dblMB As Double
        dblMB = dblKB / 1024
        _fileSize = dblMB
        Dim sSize As String
        ' The "####.##" format drops unneeded decimals, so 12 shows as "12" and 12.5 as "12.5".
        sSize = _fileSize.ToString("####.##")
        Dim sAlert As String = ""
        ' The bands are 10 < size < 13, 13 ≤ size < 15, 15 ≤ size < 20, and 20 or more. A file of
        ' exactly 10 MB or less gets no warning.
        If _fileSize > 10 And _fileSize < 13 Then
            sAlert = "Warning : This shapefile is " & sSize & "MB." + _
                                     vbNewLine + "A KML file from this data may be difficult to view in Google Earth."
        End If
        If (_fileSize >= 13) And _fileSize < 15 Then
            sAlert = "Warning : This shapefile is " & sSize & "MB." + _
                                     vbNewLine + "A KML file from this data will be difficult to view in Google Earth." + vbCrLf + _
                                     "You may want to try and reduce the size of the Shapefile"
        End If
        If (_fileSize >= 15 And _fileSize < 20) Then
            sAlert = "Warning : This shapefile is " & sSize & "MB." + _
                                     vbNewLine + "A KML file of this size probably won't work in Google Earth." + vbCrLf + _
                                     "You should try and reduce the size of the Shapefile"
        End If
        If (_fileSize >= 20) Then
            sAlert = "Warning : This shapefile is " & sSize & "MB." + _
                                     vbNewLine + "A KML file of this size probably won't work in Google Earth." + vbCrLf + _
                                     "You should try and reduce the size of the Shapefile"
        End If
        ' At most one warning is shown, because each band overwrites sAlert.
        If sAlert.Length > 0 Then
            MessageBox.Show(sAlert, "Large File Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Reads AppPath from a per-user registry key and appends "\res", converting forward slashes to
    ''' backslashes. CreateSubKey opens the key, creating it first if it is absent.
    ''' </summary>
    Private Function setGeAppPath() As String
        Dim rkAppKey As Microsoft.Win32.RegistryKey
        Dim sPath As String
        sPath = ""
        Dim sSubKey As String
        sSubKey = "Software\Google\Google Earth Plus\autoupdate\"
        rkAppKey = Registry.CurrentUser.CreateSubKey(sSubKey)
        sPath = rkAppKey.GetValue("AppPath") + "\res"
        Dim sFilePath As String = sPath.Replace("/", "\")
        Return sFilePath
    End Function

#End Region

#Region "Populate Form With Shape And Balloon Defaults "

    ''' <summary>
    ''' Shows or hides the point label, size and graphic controls. bDefaultState is True, so the
    ''' ElseIf branch is simply the Enable = True case.
    ''' </summary>
    Private Sub EnablePointOptions(ByVal Enable As Boolean)
        Dim bDefaultState As Boolean = True
        If Enable = False Then
            txtLabelSize.Visible = False
            Label5.Visible = False
            btnLabelColor.Visible = False
            txtSize.Visible = False
            btnPointGraphic.Visible = False
            txtLabelRolloverSize.Visible = False
            Label6.Visible = False
            btnLabelRolloverColor.Visible = False
            txtRollOverSize.Visible = False
            btnRolloverColor.Visible = False
            btnPointRolloverGraphic.Visible = False
            lblSelectedPointStyle.Visible = False
            lblLabelSize.Visible = False
            lblTextSize.Visible = False
            lblSelectedPointStyle.Visible = False
        ElseIf Enable = bDefaultState Then
            txtLabelSize.Visible = True
            Label5.Visible = True
            btnLabelColor.Visible = True
            txtSize.Visible = True
            btnPointGraphic.Visible = True
            ' Showing the controls also resets their text boxes from the conversion record,
            ' discarding unsaved edits.
            txtSize.Text = _currentKml.m_PointSize.ToString
            txtLabelSize.Text = _currentKml.m_LabelSize.ToString
            txtLabelRolloverSize.Text = _currentKml.m_LabelRolloverSize.ToString
            txtRollOverSize.Text = _currentKml.m_RolloverSize.ToString
            chkRollOver.Visible = True
            lblSelectedPointStyle.Visible = True
            lblLabelSize.Visible = True
            lblTextSize.Visible = True
            lblSelectedPointStyle.Visible = True
            ' The rollover controls then follow the rollover checkbox, not the Enable argument.
            If chkRollOver.Checked Then
                EnableRollOver(True)
            Else
                EnableRollOver(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles every rollover-related control together so their visibility never disagrees.
    ''' </summary>
    Private Sub EnableRollOver(ByVal Enable As Boolean)
        txtLabelRolloverSize.Visible = Enable
        Label6.Visible = Enable
        btnLabelRolloverColor.Visible = Enable
        txtRollOverSize.Visible = Enable
        btnRolloverColor.Visible = Enable
        btnPointRolloverGraphic.Visible = Enable
        lblLabelRolloverSize.Visible = Enable
        lblRolloverColor.Visible = Enable
        lblRollOverSize.Visible = Enable
        lblRolloverStyle.Visible = Enable
    End Sub

#End Region

#Region "Form Cleanup"
    ''' <summary>
    ''' Called to reset form controls and variables, for example, when there is an error instantiating the form.
    ''' </summary>
    Private Sub Cleanup()
        ' Returns the progress bar and status text to their idle state.
        ProgressBar1.Visible = False
        ProgressBar1.Value = 0
        StatusBarPanel1.Text = ""
    End Sub

    ''' <summary>
    ''' Chooses the height source in fixed precedence: Z values, then an attribute field, then the
    ''' typed value. The Z case returns -1 so callers know to take heights from the geometry
    ''' instead.
    ''' </summary>
    Private Function GetHeightVal(ByVal iIndex As Integer) As Double
        If _currentKml.m_bUseZ Then
            Return -1 ' Not Used
        ElseIf _currentKml.m_bUseAttributeForHeight Then
            ' iIndex is the shapefile row, and the height comes from that row's cell in the chosen
            ' field.
            Return GetNumAttribute(_currentKml.m_FieldIndexForHeight, iIndex)
        ElseIf _currentKml.m_bUseInput Then
            Return _currentKml.m_Height
        End If
    End Function

    ''' <summary>
    ''' Returns True if any top-level attribute node is checked. GetNodeCount(False) excludes child
    ''' nodes.
    ''' </summary>
    Private Function AreNodesChecked() As Boolean
        Dim bVal As Boolean = False
        Dim I As Integer = 0

        Dim tn As TreeNode
        For I = 0 To tvAttributes.GetNodeCount(False) - 1
            tn = tvAttributes.Nodes(I)
            If tn.Checked Then
                bVal = True
            End If
        Next
        Return bVal
    End Function

    ''' <summary>
    ''' Appends each checked top-level node's name and its shapefile field index to two parallel
    ''' lists in the conversion record. GetAttributeString relies on both lists having matching
    ''' positions.
    ''' </summary>
    Private Sub RecordCheckedNodes()
        Dim I As Integer = 0
        Dim tn As TreeNode
        For I = 0 To tvAttributes.GetNodeCount(False) - 1
            tn = tvAttributes.Nodes(I)
            If tn.Checked Then
                _currentKml.m_sAttributeName.Add(tn.Text)
                ' ReDim to Count gives Count + 1 slots, and the slot at Count - 1 is filled. For
                ' example, after the first checked node the array has two slots and index 0 holds
                ' the field index.
                ReDim Preserve _currentKml.m_sAttributeNameIndex(_currentKml.m_sAttributeName.Count)
                _currentKml.m_sAttributeNameIndex(_currentKml.m_sAttributeName.Count - 1) = SetFieldIndex(tn.Text)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds an HTML table with one "name: value" row per recorded attribute for shapefile row
    ''' iIndex. It returns "" when RecordCheckedNodes recorded nothing, so it must run after that
    ''' method.
    ''' </summary>
    Private Function GetAttributeString(ByVal iIndex As Integer) As String
        Dim bVal As Boolean = False
        Dim I As Integer = 0
        Dim sVal As String
        Dim sRetVal As String
        sRetVal = "<br><br><table border=""1""padding=""1""width=""97%"">"
        ' add the attributes from the treeview
        For I = 0 To _currentKml.m_sAttributeName.Count - 1
            sVal = GetAttribute(_currentKml.m_sAttributeNameIndex(I), iIndex)
            ' A field NAME holding "Main St" produces <tr><td>NAME:</td><td>Main St</td></tr>.
            sRetVal &= "<tr><td>" + _currentKml.m_sAttributeName(I) & ":</td><td>" & sVal & "</td></tr>"
            bVal = True
        Next
        sRetVal &= "</table>"
        If bVal Then
            Return sRetVal
        Else
            Return ""
        End If
    End Function

    Private Function GetAttributeStringTable(ByVal iIndex As Integer) As String
    End Function

    ''' <summary>
    ''' Returns fixed table markup of eleven rows. Rows 3 and 8 are bold headings with blank value
    ''' cells, and the indented rows below them hold $[name] tokens for later substitution.
    ''' </summary>
    Private Function GetAttributeStringTableTEMP(ByVal iIndex As Integer) As String
        Dim sRetVal As String

        sRetVal = "<table id='gis' border='1' cellpadding='0' cellspacing='0' width='97%'>"

        ' row #1
        sRetVal &= "<tr><td width='286px'>" & _
                        "<font size='4' face='Arial' color='777777'><b>General Floor Area (m<sup>2</sup>):</b></font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[area]</font>" & _
                        "</td></tr>"

        'row #2
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'><b>Carbon (metric tonne):</b></font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[carbon]</font>" & _
                        "</td></tr>"

        'row #3
        'cell #1
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'><b>Cost:</b></font>" & _
                        "</td>"
        'cell #2
        sRetVal &= "<td>" & _
                        "&nbsp;" & _
                        "</td></tr>"


        'row #4
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Superstructure:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[superstructure]</font>" & _
                        "</td></tr>"

        'row #5
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Podium:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[podium]</font>" & _
                        "</td></tr>"

        'row #6
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Utilities:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[utilities]</font>" & _
                        "</td></tr>"

        'row #7
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Total:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[total]</font>" & _
                        "</td></tr>"

        'row #8
        'cell #1
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'><b>Usage:</b></font>" & _
                        "</td>"
        'cell #2
        sRetVal &= "<td>" & _
                        "&nbsp;" & _
                        "</td></tr>"

        'row #9
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Commercial:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[commercial]</font>" & _
                        "</td></tr>"


        'row #10
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Residential:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[residential]</font>" & _
                        "</td></tr>"


        'row #11
        sRetVal &= "<tr><td>" & _
                        "<font size='4' face='Arial' color='777777'>&nbsp;&nbsp;&nbsp;&nbsp; Technology:</font>" & _
                        "</td>" & _
                        "<td>" & _
                        "<font size='4' face='Arial' color='777777'>$[technology]</font>" & _
                        "</td></tr>"


        'the table close tag.
        sRetVal &= "</table>"

        Return sRetVal

    End Function

    ''' <summary>
    ''' Fills the template list from the BalloonStyle elements in the XML file beside the assembly.
    ''' Load throws if that file is missing or malformed, and the exception reaches Initialize.
    ''' </summary>
    Private Sub ListBalloonTemplates()
        Dim xmlBalloonTemplatesDoc As New System.Xml.XmlDocument
        Dim iCount As Integer
        Dim oBallonNode As XmlNode
        Dim sConfigFile As String = Assembly.GetExecutingAssembly.Location.ToString
        sConfigFile = sConfigFile.Replace("LorvoBex.dll", "balloonTemplates.xml")

        xmlBalloonTemplatesDoc.Load(sConfigFile)
        Dim oBallonNodes As XmlNodeList
        oBallonNodes = xmlBalloonTemplatesDoc.SelectNodes("//BalloonStyles/BalloonStyle")

        For iCount = 0 To oBallonNodes.Count - 1
            oBallonNode = oBallonNodes(iCount)
            Try
                ' A template without an id attribute makes GetNamedItem return Nothing. The
                ' resulting exception is swallowed, so that template is simply not listed.
                lstTemplates.Items.Add(oBallonNode.Attributes.GetNamedItem("id").InnerText)
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Reloads the template file on every call and applies each template whose id equals
    ''' m_sBalloonStyle to the given style node. It always returns True, even when no template
    ''' matches.
    ''' </summary>
    Private Function ApplyBalloonStyle(ByRef style As Xml.XmlNode) As Boolean
        Dim id As String
        id = ""
        Dim bgColor As String
        bgColor = ""
        Dim iCount As Integer
        Dim oBallonNode As XmlNode
        Dim oBallonNodes As XmlNodeList
        Dim sConfigFile As String

        Dim oTextColor As String
        Dim oDisplayText As String
        oTextColor = ""
        oDisplayText = ""
        Dim oTextSize As String
        oTextSize = ""

        Dim xmlBalloonTemplatesDoc As XmlDocument
        xmlBalloonTemplatesDoc = New XmlDocument()
        sConfigFile = System.Reflection.Assembly.GetExecutingAssembly.Location.ToString
        sConfigFile = sConfigFile.Replace("LorvoBex.dll", "balloonTemplates.xml")
        xmlBalloonTemplatesDoc.Load(sConfigFile)

        oBallonNodes = xmlBalloonTemplatesDoc.SelectNodes("//BalloonStyles/BalloonStyle")

        For iCount = 0 To oBallonNodes.Count - 1
            oBallonNode = oBallonNodes(iCount)
            If oBallonNode.Attributes.GetNamedItem("id").InnerText = _currentKml.m_sBalloonStyle Then
                Try
                    id = oBallonNode.Attributes.GetNamedItem("id").InnerText
                Catch
                End Try
                ' Each child element is optional. A missing bgColor, textColor or text element
                ' leaves that value as "".
                Try
                    bgColor = oBallonNode.SelectSingleNode("bgColor").InnerText
                Catch
                End Try
                Try
                    oTextColor = oBallonNode.SelectSingleNode("textColor").InnerText
                Catch
                End Try
                Try
                    oDisplayText = oBallonNode.SelectSingleNode("text").InnerText
                    ' Placeholder substitution runs before AddBalloonStyle, so the balloon text
                    ' carries the organisation values rather than the $[...] tokens.
                    ApplyCustomBalloonData(oDisplayText)
                Catch
                End Try

                ' The call is inside the loop, so every template with a matching id adds its own
                ' style.
                m_KML.AddBalloonStyle(style, bgColor, oDisplayText, oTextColor, id)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Replaces the five organisation tokens in place through ByRef. For example, "$[website]"
    ''' becomes m_sOrgWebsite, and tokens not listed here are left untouched.
    ''' </summary>
    Private Sub ApplyCustomBalloonData(ByRef d As String)
        d = d.Replace("$[organization]", CType(_currentKml.m_sOrganizationName, String))
        d = d.Replace("$[website]", CType(_currentKml.m_sOrgWebsite, String))
        d = d.Replace("$[logo_url]", CType(_currentKml.m_sOrgIconUrl, String))
        d = d.Replace("$[header_url]", CType(_currentKml.m_sOrgHeaderUrl, String))
        d = d.Replace("$[web_ref]", CType(_currentKml.m_sAdditionalInfoUrl, String))

    End Sub
#End Region

#Region "Attribute/KML Tag Setup Functions"

    ''' <summary>
    ''' Reads a cell as Double. If the conversion fails, such as on an empty string, dblVal keeps
    ''' its default of 0.
    ''' </summary>
    Private Function GetNumAttribute(ByVal pFieldIndex As Integer, ByVal pRowIndex As Integer) As Double
        Dim dblVal As Double
        Try
            dblVal = CType(_currentKml.m_sf.CellValue(pFieldIndex, pRowIndex), Double)
        Catch
        Finally
        End Try
        Return dblVal
    End Function

    ''' <summary>
    ''' Reads a cell as a string, giving "" when the conversion fails.
    ''' </summary>
    Private Function GetAttribute(ByVal pFieldIndex As Integer, ByVal pRowIndex As Integer) As String
        Dim sVal As String
        Try
            sVal = CType(_currentKml.m_sf.CellValue(pFieldIndex, pRowIndex), String)
        Catch
            sVal = ""
        End Try
        Return sVal
    End Function

    ''' <summary>
    ''' Returns the first field whose name matches exactly. The comparison is case-sensitive, unlike
    ''' the SHAPE filter in Initialize.
    ''' </summary>
    Private Function SetFieldIndex(ByVal sFieldName As String) As Integer
        Dim x As Integer
        Dim Field As MapWinGIS.IField
        For x = 0 To _currentKml.m_sf.NumFields - 1
            Field = _currentKml.m_sf.Field(x)
            If Field.Name = sFieldName Then
                Return x
            End If
        Next
    End Function


    ''' <summary>
    ''' Enables the height text box only for "Value" and the altitude field combo only for
    ''' "Attribute". Any other string changes nothing.
    ''' </summary>
    Private Sub Change3dOptions(ByVal sVal As String)
        Select Case sVal
            Case "Attribute"
                txtHeight.Enabled = False
                cboAltitudeAttributeField.Enabled = True
            Case "ZVal"
                txtHeight.Enabled = False
                cboAltitudeAttributeField.Enabled = False
            Case "Value"
                txtHeight.Enabled = True
                cboAltitudeAttributeField.Enabled = False
        End Select
    End Sub

#End Region

#Region "Altitude"

    ''' <summary>
    ''' "Clamped To Ground" disables every altitude choice. Any other mode re-enables the attribute,
    ''' input and units controls, and the Z radio only when the shapefile has Z values.
    ''' </summary>
    Private Sub Toggle3DOptions()
        If cboAltitudeMode.Text = "Clamped To Ground" Then
            cboUnits.Enabled = False
            txtHeight.Enabled = False
            cboAltitudeAttributeField.Enabled = False
            rdoAttribute.Enabled = False
            txtHeight.Enabled = False
            cboAltitudeAttributeField.Enabled = False
            rdoZVals.Enabled = False
            txtHeight.Enabled = False
            cboAltitudeAttributeField.Enabled = False
            rdoInput.Enabled = False
        Else
            rdoAttribute.Enabled = True
            rdoInput.Enabled = True
            cboUnits.Enabled = True
            If _currentKml.m_bNoZs = False Then
                rdoZVals.Enabled = True
            End If
        End If

        ' Re-applies the mode of whichever enabled radio is checked, so the height box and field
        ' combo match it. When clamped, no radio is enabled and both stay disabled.
        If rdoAttribute.Enabled And rdoAttribute.Checked Then
            Change3dOptions("Attribute")
        End If

        If rdoInput.Enabled And rdoInput.Checked Then
            Change3dOptions("Value")
        End If

        If rdoZVals.Enabled And rdoZVals.Checked Then
            Change3dOptions("ZVal")
        End If


    End Sub

#End Region


    ''' <summary>
    ''' CheckedChanged fires on unchecking as well as checking, and this handler sets attribute mode
    ''' either way.
    ''' </summary>
    Private Sub rdoAttribute_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoAttribute.CheckedChanged
        Change3dOptions("Attribute")
    End Sub

    Private Sub rdoInput_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoInput.CheckedChanged
        Change3dOptions("Value")

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Like the other radio handlers, this runs on both check and uncheck and always sets Z-value
    ''' mode.
    ''' </summary>
    Private Sub rdoZVals_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoZVals.CheckedChanged
        Change3dOptions("ZVal")
    End Sub


End Class
