Option Strict Off
Option Explicit On
Imports MapWinGeoProc
Imports MapWinGIS
Imports System.Xml
Imports System.IO
Imports Shp2EIconManager

Partial Public Class frmMapWin2KML
    Inherits System.Windows.Forms.Form


#Region "Projection Handlers"

    'called to save the projection file
    Private Sub saveProjection(ByVal proj As String)

        'save as a prj file
        Dim sprojectionFilePath As String = IO.Path.ChangeExtension(_currentKml.m_sf.Filename, "prj")

        ' The .prj takes the shapefile's path with only the extension changed, so any existing
        ' projection beside the shapefile is replaced.
        If IO.File.Exists(sprojectionFilePath) Then
            IO.File.Delete(sprojectionFilePath)
        End If

        ' The stream is closed once the text is written, which flushes it and releases the file
        ' handle.
        Dim fs As FileStream = File.Create(sprojectionFilePath)
        AddText(fs, proj)

        fs.Close()

    End Sub

    'simple method to add text to a stream
    Private Shared Sub AddText(ByVal fs As FileStream, ByVal value As String)

        ' GetBytes returns only the encoded text; the True flag affects only the preamble, which
        ' is never written here, so the .prj has no byte order mark.
        Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(value)
        fs.Write(info, 0, info.Length)

    End Sub

    ''' <summary>
    ''' Shows the projection dialog modally, preset with DefaultProjection, and returns the chosen
    ''' projection text, or an empty string if the dialog ends with anything other than OK.
    ''' </summary>
    Public Function GetProjectionFromUser(ByVal DialogCaption As String, _
                                     ByVal DefaultProjection As String) As String

        Dim prjdlg As New frmProjectionDialog

        prjdlg.SetCaptionText(DialogCaption)
        prjdlg.SetProjection(DefaultProjection)
        prjdlg.ShowDialog()

        Dim ProjectionString As String = ""

        ' A cancelled or closed dialog leaves ProjectionString empty, so callers must treat "" as
        ' no projection chosen.
        If prjdlg.DialogResult = Windows.Forms.DialogResult.OK Then
            ProjectionString = prjdlg.GetProjection()
        End If

        prjdlg.Close()

        prjdlg.Dispose()

        Return ProjectionString

    End Function

#End Region

#Region "FileLoad"
    ''' <summary>
    ''' Starting a process with only FileName set opens the file through its shell association. The
    ''' COM fallback below runs only if that start throws.
    ''' </summary>
    Private Sub OpenKmlFile(ByVal Path As String)
        Dim info As New System.Diagnostics.ProcessStartInfo
        info.FileName = Path

        Try
            System.Diagnostics.Process.Start(info)
        Catch
            MessageBox.Show("Error loading KML into Google Earth." & vbCr & _
                                "Check your system to make sure KML files are registered to open with Google Earth" & vbCr & _
                                "the KML file " & Path & " may be loaded manually", _
                                "Error loading KML", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Try
                'this doesn't really work but I'm afraid to get rid of it
                Dim objGE As New EARTHLib.ApplicationGE
                ' The second argument is passed as 1 here but as True in LoadNetworkLink.
                objGE.OpenKmlFile(Path, 1)
            Catch ex As Exception
                MessageBox.Show("Google Earth is not ready to load a file." & vbCr & _
                                "Try again once Google Earth is Open", _
                                "Loading Google Earth", Windows.Forms.MessageBoxButtons.OK)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' GetSaveFileInfo must run first because it fills _currentKml.m_sFilePath. The KML is saved
    ''' and the form closed only when StartRoutine reports success.
    ''' </summary>
    Private Sub SaveAs()

        GetSaveFileInfo()

        'The user cancelled
        If _currentKml.m_sFilePath = "" Then
            Exit Sub
        End If

        ' If StartRoutine returns False, nothing is written and the form stays open.
        If StartRoutine() Then
            'Save KML
            m_KML.SaveKml(_currentKml.m_sFilePath)

            Me.Close() 'To close current window

        End If

    End Sub

    ''' <summary>
    ''' Same path-then-build order as SaveAs, but the form stays open and the saved file is opened
    ''' for viewing instead.
    ''' </summary>
    Private Sub SaveLoad()

        GetSaveFileInfo()

        'The user cancelled
        If _currentKml.m_sFilePath = "" Then Exit Sub


        If StartRoutine() Then
            'Save KML
            m_KML.SaveKml(_currentKml.m_sFilePath)

            'Open in Google Earth
            OpenKmlFile(_currentKml.m_sFilePath)

        End If

    End Sub

    ''' <summary>
    ''' The first call asks for a save path and swaps the toolbar icon. Later calls reuse the same
    ''' path and reload the link file rather than opening a new one.
    ''' </summary>
    Private Sub LoadNetworkLink()
        Dim tempPath As String

        If _currentKml.m_bLinkLoaded = False Then
            GetSaveFileInfo()
            ' Image index 3 of ImageList2 marks the toolbar button once a link has been loaded.
            ToolStripButton4.Image = ImageList2.Images(3)

        End If

        'The user cancelled
        If _currentKml.m_sFilePath = "" Then Exit Sub

        If StartRoutine() Then

            'This also creates the combined KML File
            CreateNetworkLink(_currentKml.m_sKmlLayerName, _
                              _currentKml.m_sFilePath, False)

            ' The link file sits beside the main KML, for example "C:\out\roads.kml" becomes
            ' "C:\out\roads_Link.kml". Every ".kml" in the path is replaced, not just the
            ' extension.
            tempPath = _currentKml.m_sFilePath.Replace(".kml", "_Link.kml")

            'Save KML
            m_KML.SaveKml(_currentKml.m_sFilePath)

            'Open in Google Earth
            'this is to reload the file
            If _currentKml.m_bLinkLoaded Then
                ' On a reload the COM object opens the link file directly, skipping the
                ' shell-association path and its error messages.
                Dim objGE As New EARTHLib.ApplicationGE
                objGE.OpenKmlFile(tempPath, True)

            Else
                OpenKmlFile(tempPath)
            End If
            ' Set only after a successful StartRoutine, so a failed first attempt will ask for a
            ' path again next time.
            _currentKml.m_bLinkLoaded = True

        End If

    End Sub
#End Region

#Region "View Chkbox"

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frm As New frmAbout
        frm.Show()
    End Sub
    ''' <summary>
    ''' Shows or hides every rollover-related control together and flags the label settings as
    ''' changed, so they are rebuilt on export.
    ''' </summary>
    Private Sub chkRollOver_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRollOver.CheckedChanged
        _currentKml.m_bLabelChanged = True
        If chkRollOver.Checked = True Then

            txtLabelRolloverSize.Visible = True
            Label6.Visible = True
            btnLabelRolloverColor.Visible = True

            txtRollOverSize.Visible = True
            btnRolloverColor.Visible = True

            lblRolloverStyle.Visible = True
            lblRolloverColor.Visible = True
            lblRollOverSize.Visible = True
            lblLabelRolloverSize.Visible = True

            'Only visible for vector shapefiles
            btnPointRolloverGraphic.Visible = True
        Else

            lblRolloverStyle.Visible = False
            lblRolloverColor.Visible = False
            lblRollOverSize.Visible = False
            lblLabelRolloverSize.Visible = False

            txtLabelRolloverSize.Visible = False
            Label6.Visible = False
            btnLabelRolloverColor.Visible = False

            txtRollOverSize.Visible = False
            btnRolloverColor.Visible = False

            'Only visible for vector shapefiles
            btnPointRolloverGraphic.Visible = False
        End If

    End Sub
    Private Sub btnRolloverColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRolloverColor.Click

        ' sender is the clicked button, so GetColor also repaints that button with the chosen
        ' colour.
        _currentKml.m_sRolloverColor = GetColor(sender, _currentKml.m_sRolloverColor)

    End Sub
    ''' <summary>
    ''' KML colours are written alpha, blue, green, red (aabbggrr), the reverse of HTML order. For
    ''' example, R=255, G=128, B=0 gives "FF" &amp; "00" &amp; "80" &amp; "FF" = "FF0080FF". Cancel
    ''' gives back sCurrent and leaves the button as it is.
    ''' </summary>
    Private Function GetColor(ByVal pButton As Button, ByVal sCurrent As String) As String
        Dim sNewColor, sBlue, sGreen As String
        Dim oColorDialog As New ColorDialog
        Dim oColor As New Color

        If oColorDialog.ShowDialog() <> DialogResult.OK Then Return sCurrent
        oColor = oColorDialog.Color

        'Reverse HTML Colors
        sBlue = Hex(oColor.B)
        sNewColor = Hex(oColor.R)
        sGreen = Hex(oColor.G)

        ' Hex gives no leading zero, so a component of 5 gives "5" and is padded to "05" to keep
        ' each channel two digits wide.
        If sBlue.Length = 1 Then sBlue = "0" & sBlue
        If sNewColor.Length = 1 Then sNewColor = "0" & sNewColor
        If sGreen.Length = 1 Then sGreen = "0" & sGreen


        pButton.BackColor = oColor

        'Send Alpha Blue Green Red
        Return "FF" & sBlue & sGreen & sNewColor
    End Function
#End Region

#Region "Sort Features"
    ''' <summary>
    ''' Toggles the menu tick and _currentKml.m_bSortFeatures together, so the two always match
    ''' after a click.
    ''' </summary>
    Private Sub mnuSort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSort.Click
        If mnuSort.Checked = False Then
            mnuSort.Checked = True
            _currentKml.m_bSortFeatures = True
        Else
            mnuSort.Checked = False
            _currentKml.m_bSortFeatures = False
        End If
    End Sub
#End Region

#Region "Close"
    Private Sub mnuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub

#End Region

#Region "KeyPress"
    Private Sub txtOpacity_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtOpacity.KeyPress
        ' And binds tighter than Or. Characters between "/" (47) and ":" (58) are exactly "0" to
        ' "9", and Backspace is let through so the user can still delete.
        If e.KeyChar > "/" And e.KeyChar < ":" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers 0-9 and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only if it is wired to a control elsewhere.
    ''' </summary>
    Private Sub txtHeight_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

        If e.KeyChar > "/" And e.KeyChar < ":" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers 0-9 and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub

    Private Sub txtRollOverSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRollOverSize.KeyPress
        ' Characters after "-" (45) and before ":" (58), less "/", leave "." and "0" to "9". For
        ' example "2.5" is accepted, while "-" and "," are rejected. More than one "." can still
        ' be typed.
        If e.KeyChar > "-" And e.KeyChar < ":" And e.KeyChar <> "/" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers, the decimal point and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub

    Private Sub txtSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSize.KeyPress
        If e.KeyChar > "-" And e.KeyChar < ":" And e.KeyChar <> "/" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers, the decimal point and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub

    Private Sub txtLabelSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLabelSize.KeyPress
        If e.KeyChar > "-" And e.KeyChar < ":" And e.KeyChar <> "/" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers, the decimal point and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub

    Private Sub txtLabelRolloverSize_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLabelRolloverSize.KeyPress
        If e.KeyChar > "-" And e.KeyChar < ":" And e.KeyChar <> "/" Or e.KeyChar = ChrW(Keys.Back) Then
            'Allow Numbers, the decimal point and Backspace
            e.Handled = False
        Else
            'Throw-out anything else.
            e.Handled = True
        End If
    End Sub
#End Region

#Region "handleIcon"

    ''' <summary>
    ''' m_bNamedImage decides which icon the picture chosen in the viewer updates: true for the
    ''' point icon, false for the rollover icon. It is set before the viewer is shown.
    ''' </summary>
    Private Sub handleIcon(ByVal sender As Object, ByVal e As Shp2EIconManager.PictureSelectedEventArgs) Handles ChangeIcon.PictureUpdated

        If m_bNamedImage = True Then

            'Populate current Point values
            m_oNamedImage.FileAppPath = e.FileAppPath
            m_oNamedImage.FileGlobalPath = e.FileGlobalPath
            m_oNamedImage.FileName = e.FileName
            m_oNamedImage.FullName = e.FullName
            m_oNamedImage.IconType = e._IconType

            If e._IconType = PictureSelectedEventArgs.iconType.globalIcon Then
                ' Global icons are joined with "/" as a URL-style path, for example "icons" and
                ' "a.png" give "icons/a.png". Other icon types are joined with "\" as a local file
                ' path.
                _currentKml.m_PointStyle = e.FileGlobalPath & "/" & e.FileName
            Else
                _currentKml.m_PointStyle = e.FileGlobalPath & "\" & e.FileName
            End If

            ' The bitmap is loaded from e.FullName, so a missing or unreadable file throws here
            ' after the style string has already been updated.
            Dim oImage As New Bitmap(e.FullName)
            btnPointGraphic.BackgroundImage = oImage

        Else

            'Populate current Rollover values
            m_oNamedRolloverImage.FileAppPath = e.FileAppPath
            m_oNamedRolloverImage.FileGlobalPath = e.FileGlobalPath
            m_oNamedRolloverImage.FileName = e.FileName
            m_oNamedRolloverImage.FullName = e.FullName
            m_oNamedRolloverImage.IconType = e._IconType

            If e._IconType = PictureSelectedEventArgs.iconType.globalIcon Then
                _currentKml.m_RolloverPointStyle = e.FileGlobalPath & "/" & e.FileName
            Else
                _currentKml.m_RolloverPointStyle = e.FileGlobalPath & "\" & e.FileName
            End If

            Dim oImage As New Bitmap(e.FullName)
            btnPointRolloverGraphic.BackgroundImage = oImage


        End If

    End Sub

    ''' <summary>
    ''' sButton must be exactly "Point" or "Rollover". Any other value changes nothing. pButton is
    ''' only read, for its background image and layout.
    ''' </summary>
    Public Sub ChangeSelectedButton(ByVal sButton As String, ByVal Url As String, ByRef pButton As Button)

        Select Case sButton
            Case "Point"
                _currentKml.m_PointStyle = Url
                btnPointGraphic.BackgroundImage = pButton.BackgroundImage
                btnPointGraphic.BackgroundImageLayout = pButton.BackgroundImageLayout
            Case "Rollover"
                _currentKml.m_RolloverPointStyle = Url
                btnPointRolloverGraphic.BackgroundImage = pButton.BackgroundImage
                btnPointRolloverGraphic.BackgroundImageLayout = pButton.BackgroundImageLayout
        End Select

    End Sub

    Private Sub btnPointRolloverGraphic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPointRolloverGraphic.Click
        ' Must be set before the viewer is shown so handleIcon routes the chosen picture to the
        ' rollover fields.
        m_bNamedImage = False
        ' A fresh viewer is assigned to ChangeIcon, and because handleIcon handles
        ' ChangeIcon.PictureUpdated, the handler follows the new instance.
        ChangeIcon = New BitmapViewerHost()
        ChangeIcon.setBitmap(m_oNamedRolloverImage)
        ChangeIcon.Show()

    End Sub

#End Region

#Region "CentroidClick"
    ''' <summary>
    ''' Unchecking clears chkRollOver first, which fires its handler to hide the rollover controls,
    ''' then disables the rollover option and point options.
    ''' </summary>
    Private Sub chkCreateCentroid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCreateCentroid.CheckedChanged

        If chkCreateCentroid.Checked = True Then
            EnablePointOptions(True)
            chkRollOver.Enabled = True
            chkLabelsAtHeight.Visible = True
        Else
            chkRollOver.Checked = False
            chkRollOver.Enabled = False
            chkLabelsAtHeight.Visible = False
            EnablePointOptions(False)
        End If

    End Sub
#End Region

#Region "Sort by Attribute"
    Private Sub chkOrderByFeatureName_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOrderByFeatureName.CheckedChanged

        ' With no attribute chosen, the box is forced back off. That re-enters this handler
        ' through the Else branch, which also unticks mnuSort.
        If chkOrderByFeatureName.Checked = True AndAlso (cboFeatureName.Text = "--Select Attribute--" Or cboFeatureName.Text = "") Then
            MessageBox.Show("A Feature Name must be selected for this option to work", "Feature Name Required", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Warning)
            chkOrderByFeatureName.Checked = False
            _currentKml.m_bSortFeatures = False
        Else
            If chkOrderByFeatureName.Checked = False Then
                mnuSort.Checked = False
                _currentKml.m_bSortFeatures = False
            Else
                mnuSort.Checked = True
                _currentKml.m_bSortFeatures = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' Clearing the checkbox here also runs chkOrderByFeatureName_CheckedChanged, which resets
    ''' _currentKml.m_bSortFeatures.
    ''' </summary>
    Private Sub cboFeatureName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFeatureName.SelectedIndexChanged
        If cboFeatureName.Text = "" Then
            chkOrderByFeatureName.Checked = False
            mnuSort.Checked = False
        End If

    End Sub
#End Region

#Region "Colors"
    Private Sub btnLabelColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLabelColor.Click
        _currentKml.m_LabelColor = GetColor(sender, _currentKml.m_LabelColor)
    End Sub

    Private Sub btnLabelRolloverColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLabelRolloverColor.Click
        _currentKml.m_LabelRolloverColor = GetColor(sender, _currentKml.m_LabelRolloverColor)
    End Sub
#End Region

#Region "Checkboxes"


    Private Sub btnSelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Need to activate checkboxes
        SetAttributeCheckStatus(True)

    End Sub

    Private Sub btnUnselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'Need to deactivate checkboxes
        SetAttributeCheckStatus(False)
    End Sub
    ''' <summary>
    ''' Only top-level tree nodes are changed, and child nodes keep their state. An empty tree
    ''' returns at once.
    ''' </summary>
    Private Sub SetAttributeCheckStatus(ByVal bIsOn As Boolean)

        If tvAttributes.Nodes.Count = 0 Then
            Exit Sub
        End If

        Dim i As Integer

        'Need to activate checkboxes
        For i = 0 To tvAttributes.Nodes.Count - 1
            tvAttributes.Nodes(i).Checked = bIsOn

        Next

    End Sub
#End Region

#Region "GeoRSS"
    Private Sub btnGeoRss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGeoRss.Click


        'Function to export to GeoRSS
        ExportAsGeoRss()

    End Sub

#End Region

#Region "ShowNAIP"
    Private Sub chkUseMapSymbols_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseMapSymbols.CheckedChanged
        If chkUseMapSymbols.Checked = False Then

            'Change new setting
            EnablePointOptions(True)
            chkRollOver.Enabled = True

        Else
            chkRollOver.Checked = False
            chkRollOver.Enabled = False

            'Just changing the icon will not be enough.  
            'Must change everything!
            EnablePointOptions(False)

        End If


    End Sub
#End Region

#Region "ExportViews"
    Private Sub rdoExportCurrentView_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoExportAll.CheckedChanged, rdoExportCurrentView.CheckedChanged
        If rdoExportCurrentView.Checked = True Then
            grpViewOptions.Visible = True
        Else
            grpViewOptions.Visible = False
        End If

    End Sub
#End Region

#Region "EditAttributes"
    Private Sub btnEditAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditAttributes.Click

        Dim oAttributes As New frmAttributes
        oAttributes.Show()

    End Sub
#End Region

#Region "Templates"
    Private Sub lstTemplates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTemplates.SelectedIndexChanged
        lblSelectedTemplate.Text = lstTemplates.Text

    End Sub
#End Region

#Region "Export Files in Folder"
    Private Sub btnExportDirectory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportDirectory.Click
        'For Batch Mode
        BatchFiles = New frmBatch(_currentKml)
        BatchFiles.ShowDialog()

    End Sub

    ''' <summary>
    ''' Runs when the batch dialog raises Alarm. The current layer is exported first as the parent
    ''' KML, then each listed shapefile is exported to its own KML in the same chosen folder.
    ''' </summary>
    Private Sub handleBatch(ByVal sender As Object, ByVal e As frmBatch.ShapefileBatchEventsArgs) Handles BatchFiles.Alarm

        Dim FilesToBatch As New List(Of String)
        FilesToBatch = e.FilesToBatch

        Dim sNetworkFile As String = ""
        Dim iFileCount As Integer = 0
        ' The batch dialog is hidden and closed, and pending messages are processed, so the main
        ' form repaints before the folder dialog opens.
        BatchFiles.Visible = False
        BatchFiles.Close()
        Me.Focus()
        Application.DoEvents()

        Dim sOutputDir As String

        'Check License
        If m_bValidLicense = False Then
            ' The licence alert is shown, but the export carries on after it.
            LicenseAlert()
        End If

        'Get directory
        sOutputDir = GetDir()

        'Return if the user hits cancel
        If sOutputDir = "" Then
            Exit Sub
        End If

        Dim sFile As String = IO.Path.GetFileNameWithoutExtension(_currentKml.m_sfName)
        ' For example, m_sfName "C:\data\roads.shp" and folder "D:\out" give "D:\out\roads.kml".
        _currentKml.m_sFilePath = (sOutputDir & "\" & sFile & ".kml")

        'Parent KML Creation
        If Not StartRoutine() Then Exit Sub

        'Save KML
        m_KML.SaveKml(_currentKml.m_sFilePath)

        'Child KML Creation
        sNetworkFile = _currentKml.m_sFilePath.Replace(".shp", ".mwsr")

        If FilesToBatch.Count >= 1 Then

            For iFileCount = 0 To FilesToBatch.Count - 1
                'Create Layer
                Dim shpLayer As MapWindow.Interfaces.Layer
                Dim shFile As New MapWinGIS.Shapefile

                ' Each batch file is opened, added to the map's layers and given its saved layer
                ' properties before becoming the current layer, so _currentKml points at the last
                ' batch layer once the loop ends.
                shFile.Open(FilesToBatch(iFileCount))
                shpLayer = g_MW.Layers.Add(shFile)
                shpLayer.LoadShapeLayerProps("")

                'Set variables
                _currentKml.m_layer = shpLayer
                _currentKml.m_sf = shFile

                'Save File name/path
                Dim sCurFile As String
                sCurFile = System.IO.Path.GetFileNameWithoutExtension(FilesToBatch(iFileCount))
                ' Each child KML is named after its shapefile, for example "C:\data\rivers.shp"
                ' becomes "D:\out\rivers.kml".
                _currentKml.m_sFilePath = (sOutputDir & "\" & sCurFile & ".kml")

                'Write KML File
                WriteKmlFile()

                'Save KML File
                m_KML.SaveKml(_currentKml.m_sFilePath)

                'Reset GeoKML
                m_KML = Nothing
            Next
        End If

    End Sub


    ''' <summary>
    ''' Returns the chosen folder, or an empty string if the dialog is not confirmed with OK.
    ''' </summary>
    Private Function GetDir() As String
        Dim browser As New FolderBrowserDialog
        Dim sRetStr As String = ""

        If browser.ShowDialog = Windows.Forms.DialogResult.OK Then

            sRetStr = browser.SelectedPath

        End If
        Return sRetStr
    End Function

#End Region

#Region "Attribution and Balloons"


    ''' <summary>
    ''' Reads organisation, website, logo, header and reference values from the XML file beside the
    ''' assembly into _currentKml, then shows them in the text boxes.
    ''' </summary>
    Private Sub LoadBalloonDefaults()

        Dim doc As New XmlDocument
        Dim apppath As String

        apppath = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
        ' The settings file is found by swapping the assembly's file name in its full path for the
        ' XML file name, so it must sit in the same folder.
        apppath = apppath.Replace("LorvoBex.dll", "lorvobex.xml")

        ' With no resolver, the document cannot fetch external DTDs or entities while loading.
        doc.XmlResolver = Nothing
        ' Load sits outside any Try, so a missing or malformed settings file throws to the caller.
        doc.Load(apppath)
        ' Each value has its own Try, so a missing node leaves only that field at its previous
        ' value while the others still load.
        Try
            _currentKml.m_sOrganizationName = doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='organization']").SelectSingleNode("value").InnerText
        Catch
        End Try
        Try
            _currentKml.m_sOrgWebsite = doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='website']").SelectSingleNode("value").InnerText
        Catch
        End Try
        Try
            _currentKml.m_sOrgIconUrl = doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='logo_url']").SelectSingleNode("value").InnerText
        Catch
        End Try
        Try
            _currentKml.m_sOrgHeaderUrl = doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='header_url']").SelectSingleNode("value").InnerText
        Catch
        End Try
        Try
            _currentKml.m_sAdditionalInfoUrl = doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='web_ref']").SelectSingleNode("value").InnerText
        Catch
        End Try


        txtOrganization.Text = _currentKml.m_sOrganizationName
        txtOrgWebSite.Text = _currentKml.m_sOrgWebsite
        txtOrgIconUrl.Text = _currentKml.m_sOrgIconUrl
        txtHeaderUrl.Text = _currentKml.m_sOrgHeaderUrl
        txtAdditionalInfoUrl.Text = _currentKml.m_sAdditionalInfoUrl


    End Sub

    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ResetBalloonDefaults()
    End Sub
    ''' <summary>
    ''' Writes fixed default values into _currentKml, the XML nodes and the text boxes, then saves
    ''' the file. Nodes absent from the file are skipped, not created.
    ''' </summary>
    Private Sub ResetBalloonDefaults()

        Dim doc As New XmlDocument
        Dim apppath As String

        apppath = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
        apppath = apppath.Replace("LorvoBex.dll", "lorvobex.xml")

        doc.XmlResolver = Nothing
        doc.Load(apppath)
        _currentKml.m_sOrganizationName = "LorvoBex"
        _currentKml.m_sOrgWebsite = "http://www.lorvobex.example"
        _currentKml.m_sOrgIconUrl = "http://lorvobex.example/Documents/logo_2.png"
        _currentKml.m_sOrgHeaderUrl = "http://lorvobex.example/Documents/shp2e3.gif"
        _currentKml.m_sAdditionalInfoUrl = "http://www.lorvobex.example"

        Try
            doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='organization']").SelectSingleNode("value").InnerText = _currentKml.m_sOrganizationName
        Catch
        End Try
        Try
            doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='website']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgWebsite
        Catch
        End Try
        Try
            doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='logo_url']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgIconUrl
        Catch
        End Try
        Try
            doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='header_url']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgHeaderUrl
        Catch
        End Try
        Try
            doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='web_ref']").SelectSingleNode("value").InnerText = _currentKml.m_sAdditionalInfoUrl
        Catch
        End Try


        txtOrganization.Text = _currentKml.m_sOrganizationName
        txtOrgWebSite.Text = _currentKml.m_sOrgWebsite
        txtOrgIconUrl.Text = _currentKml.m_sOrgIconUrl
        txtHeaderUrl.Text = _currentKml.m_sOrgHeaderUrl
        txtAdditionalInfoUrl.Text = _currentKml.m_sAdditionalInfoUrl

        ' Saved to the same path it was loaded from, overwriting the settings file.
        doc.Save(apppath)

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        SaveBalloonDefaults()
    End Sub

    ''' <summary>
    ''' Copies the text boxes into _currentKml before touching the XML, so the in-memory values
    ''' change even if the load or save then fails.
    ''' </summary>
    Private Sub SaveBalloonDefaults()

        Try
            Dim doc As New XmlDocument
            Dim apppath As String

            apppath = System.Reflection.Assembly.GetExecutingAssembly().Location.ToString
            apppath = apppath.Replace("LorvoBex.dll", "lorvobex.xml")

            doc.XmlResolver = Nothing
            doc.Load(apppath)

            _currentKml.m_sOrganizationName = txtOrganization.Text
            _currentKml.m_sOrgWebsite = txtOrgWebSite.Text
            _currentKml.m_sOrgIconUrl = txtOrgIconUrl.Text
            _currentKml.m_sOrgHeaderUrl = txtHeaderUrl.Text
            _currentKml.m_sAdditionalInfoUrl = txtAdditionalInfoUrl.Text
            Try
                doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='organization']").SelectSingleNode("value").InnerText = _currentKml.m_sOrganizationName
            Catch
            End Try
            Try
                doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='website']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgWebsite
            Catch
            End Try
            Try
                doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='logo_url']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgIconUrl
            Catch
            End Try
            Try
                doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='header_url']").SelectSingleNode("value").InnerText = _currentKml.m_sOrgHeaderUrl
            Catch
            End Try
            Try
                doc.SelectSingleNode("//lorvobex/ExtendedData/Data [@name='web_ref']").SelectSingleNode("value").InnerText = _currentKml.m_sAdditionalInfoUrl
            Catch
            End Try

            doc.Save(apppath)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnSelectAll2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAll2.Click

        Try
            checkAllAttributes(True)
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Like SetAttributeCheckStatus, it sets only top-level nodes. Its callers ignore any
    ''' exception.
    ''' </summary>
    Private Sub checkAllAttributes(ByVal check As Boolean)

        Dim i As Integer = 0
        For i = 0 To tvAttributes.Nodes.Count - 1
            tvAttributes.Nodes(i).Checked = check
        Next


    End Sub

    Private Sub btnUnselectAll2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnselectAll2.Click

        Try
            checkAllAttributes(False)
        Catch

        End Try


    End Sub
#End Region

    Private Sub chkDocLocked_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDocLocked.CheckedChanged
        ' A locked document is always marked open too. Unchecking locked leaves the open box as it
        ' is.
        If chkDocLocked.Checked Then
            chkDocOpen.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Toggles the menu tick and _currentKml.m_bMakeEditable together, keeping them in step.
    ''' </summary>
    Private Sub mnuMakeEditable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMakeEditable.Click
        If mnuMakeEditable.Checked = False Then
            _currentKml.m_bMakeEditable = True
            mnuMakeEditable.Checked = True
        Else
            _currentKml.m_bMakeEditable = False
            mnuMakeEditable.Checked = False
        End If
    End Sub
End Class
