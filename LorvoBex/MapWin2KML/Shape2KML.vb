' Connects the KML writer to MapWindow as a plug-in. Initialize stores the host and its main form
' in the shared globals and builds a menu whose items depend on the license type. ItemClicked
' turns the clicked item name into one action, such as opening the export editor or a capture
' form. The layer events close the shared KmlEditor form when a layer that is not a shapefile is
' selected. Initialize has to run before the other members, because they read g_MW and the license
' flag it sets.
Imports MapWindow.Interfaces

Namespace MapWin2KML
Public Class Shape2KML
    Implements MapWindow.Interfaces.IPlugin
    Private mExperationDate As Date
    Private m_MapWindowBuiltToVersion As String
    ''' <summary>
    ''' This one string serves as the menu caption, the plug-in Name and the toolbar button name
    ''' that Terminate removes.
    ''' </summary>
    Private Const c_ButtonName As String = "LorvoBex"
    Private Const c_BarName As String = "Shape2KMLBar"
    ''' <summary>
    ''' Parent key that every menu item below is added under.
    ''' </summary>
    Private Const c_MenuName As String = "Shape2KmlMenu"
    Private m_Button As MapWindow.Interfaces.ToolbarButton
    Private m_Menu As MapWindow.Interfaces.MenuItem
    Private m_Menu2 As MapWindow.Interfaces.MenuItem
    Private m_Menu3 As MapWindow.Interfaces.MenuItem
    Private m_licenseMenu As MapWindow.Interfaces.MenuItem
    Private m_MapWindowForm As System.Windows.Forms.Form
    Private m_bitmap As System.Drawing.Bitmap
    Private m_hBitmap As IntPtr
    ''' <summary>
    ''' Stays False unless Initialize finds a LorvoBex or LorvoBexPro license. Evaluation,
    ''' EvaluationFull and Invalid all leave the default False.
    ''' </summary>
    Private m_bValidLicense As Boolean

    Public ReadOnly Property Author() As String Implements MapWindow.Interfaces.IPlugin.Author
        Get
            Return "KmlDev"
        End Get
    End Property

    Public ReadOnly Property BuildDate() As String Implements MapWindow.Interfaces.IPlugin.BuildDate
        Get
            Dim d As String
            Try
                ' FileDateTime returns a Date, which is turned into text in the current culture's
                ' format. Any failure falls back to the fixed literal.
                d = FileDateTime(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Catch
                d = "10/20/2009"
            End Try
            Return d
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements MapWindow.Interfaces.IPlugin.Description
        Get
            Return "Converts Shapefiles to Keyhole Markup Language (KML) for viewing in Google Earth."
        End Get
    End Property

    Public Sub Initialize(ByVal MapWin As MapWindow.Interfaces.IMapWin, ByVal ParentHandle As Integer) Implements MapWindow.Interfaces.IPlugin.Initialize
        ' Set these globals first, because ItemClicked, LoadImageLayer, LayerIsShapefile and
        ' Terminate all go through g_MW.
        g_MW = MapWin
        ' Wraps the host's window handle as a Form so it can be passed to the export editor later.
        m_MapWindowForm = System.Windows.Forms.Form.FromHandle(New IntPtr(ParentHandle))
        g_MapWindowForm = m_MapWindowForm
        Dim checkLicense As LorvoBex.EncyptedLicense.LorvoBexLicense
        checkLicense = EncyptedLicense.LorvoBexLicense.Expired
        ' This result decides which menu items exist and sets the cached m_bValidLicense below.
        checkLicense = Utilities.GetLorvoBexLicenseType()

        'Add the KML Menu Option
        Dim mnus As MapWindow.Interfaces.Menus = MapWin.Menus
        ' Top-level entry. Every AddMenu after this names c_MenuName as the parent, so the items
        ' appear beneath it.
        m_Menu = mnus.AddMenu(c_MenuName)
        m_Menu.Text = c_ButtonName
        m_Menu.Category = "KML Writer"

        m_Menu = mnus.AddMenu("ExportToKML", c_MenuName)
        m_Menu.Text = "Export to KML"
        m_Menu.Category = "KML Writer"
        m_Menu.Enabled = True

        m_Menu = mnus.AddMenu("ExportMapToKML", c_MenuName)
        m_Menu.Text = "Quick Map Overlay"
        m_Menu.Category = "KML Writer"
        m_Menu.BeginsGroup = True

        m_Menu2 = mnus.AddMenu("GetGeImage", c_MenuName)
        m_Menu2.Text = "Get Image from GE"
        m_Menu2.Category = "KML Writer"
        m_Menu2.Enabled = True

        m_Menu2 = mnus.AddMenu("CaptureCurrentView", c_MenuName)
        m_Menu2.Text = "Capture Current View"
        m_Menu2.Category = "KML Writer"
        m_Menu2.Enabled = True

        ' Advanced Tools only appears for the full LorvoBex license type.
        If checkLicense = EncyptedLicense.LorvoBexLicense.LorvoBex Then
            m_Menu2 = mnus.AddMenu("GetGeImageColor", c_MenuName)
            m_Menu2.Text = "Advanced Tools"
            m_Menu2.Category = "KML Writer"
            m_Menu2.Enabled = True
        End If


        m_Menu2 = mnus.AddMenu("Help", c_MenuName)
        m_Menu2.Text = "Help"
        m_Menu2.Category = "KML Writer"
        m_Menu2.Enabled = True
        m_Menu2.BeginsGroup = True

        m_Menu2 = mnus.AddMenu("About", c_MenuName)
        m_Menu2.Text = "About"
        m_Menu2.Category = "KML Writer"
        m_Menu2.Enabled = True
        m_Menu2.BeginsGroup = True


        ' The register item is added for every listed license type except LorvoBex and
        ' LorvoBexPro.
        If checkLicense = EncyptedLicense.LorvoBexLicense.Expired Or _
        checkLicense = EncyptedLicense.LorvoBexLicense.Evaluation Or _
        checkLicense = EncyptedLicense.LorvoBexLicense.EvaluationFull Or _
        checkLicense = EncyptedLicense.LorvoBexLicense.Invalid Then
            m_licenseMenu = mnus.AddMenu("Register LorvoBex", c_MenuName)
            m_licenseMenu.Text = "Register LorvoBex"
            m_licenseMenu.Category = "KML Writer"
            m_licenseMenu.Enabled = True
        End If
        ' Any other license value leaves the flag unchanged.
        If checkLicense = EncyptedLicense.LorvoBexLicense.Expired Then
            m_bValidLicense = False
        ElseIf checkLicense = EncyptedLicense.LorvoBexLicense.LorvoBex Or checkLicense = EncyptedLicense.LorvoBexLicense.LorvoBexPro Then
            m_bValidLicense = True
        End If
        ' Only the last item stored in m_Menu, the Quick Map Overlay entry, is tested here. The
        ' later items are held in m_Menu2 or m_licenseMenu.
        If m_Menu Is Nothing Then
            MsgBox("Error initializing the KML Editor Plug-in!", MsgBoxStyle.Critical, "Error")
        End If

    End Sub

    Public Sub ItemClicked(ByVal ItemName As String, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.ItemClicked
        ' The name matching below sets these flags, and the actions run afterwards in a fixed
        ' order. The names are all distinct, so at most one flag is True per call.
        Dim DoExportToKml As Boolean = False
        Dim DoExportMapToKML As Boolean = False
        Dim OpenDBFTool As Boolean = False
        Dim DoGetGeImage As Boolean = False
        Dim DoGetGeImageColor As Boolean = False
        Dim DoHelp As Boolean = False
        Dim DoCaptureView As Boolean = False

        'Code To Activate KML Menu Selection
        If ItemName = "ExportToKML" AndAlso LayerIsShapefile(g_MW.Layers.CurrentLayer) = True Then

            DoExportToKml = True

        End If
        If ItemName = "ExportToKML" AndAlso LayerIsShapefile(g_MW.Layers.CurrentLayer) = False Then
            MessageBox.Show("You must load a shapefile into MapWindow and select it in the Table of Contents to use LorvoBex", "Select Shapefile to Convert", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            Return
        End If

        If ItemName = "ExportMapToKML" Then
            DoExportMapToKML = True
        End If
        If ItemName = "GetGDB" Then
            OpenDBFTool = True
        End If
        If ItemName = "CaptureCurrentView" Then
            DoCaptureView = True
        End If
        If ItemName = "GetGeImage" Then
            DoGetGeImage = True
        End If
        If ItemName = "GetGeImageColor" Then
            DoGetGeImageColor = True
        End If
        If ItemName = "Help" Then
            DoHelp = True
        End If
        ' About opens immediately instead of going through a flag.
        If ItemName = "About" Then
            Dim frm As New frmAbout
            frm.Show()
        End If

        If DoHelp Then

            Dim url As String = "http://help.kmlwriter.example/"
            ' Process.Start with a web address opens it in the default browser.
            System.Diagnostics.Process.Start(url)

        End If


        Dim checkLicense As LorvoBex.EncyptedLicense.LorvoBexLicense

        ' The license is read fresh on every click for the register item. Quick Map Overlay
        ' instead uses m_bValidLicense as cached by Initialize.
        checkLicense = Utilities.GetLorvoBexLicenseType()
        If ItemName = "Register LorvoBex" Then
            If checkLicense = EncyptedLicense.LorvoBexLicense.Expired Or _
                checkLicense = EncyptedLicense.LorvoBexLicense.Evaluation Or _
                checkLicense = EncyptedLicense.LorvoBexLicense.EvaluationFull Or _
                checkLicense = EncyptedLicense.LorvoBexLicense.Invalid Then
                Dim frm As New frmUnlockLorvoBex
                frm.Show()
            Else
                MessageBox.Show("LorvoBex is registered", "Registered", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If

        Dim todayDate As Date
        todayDate = Now.Date

        If DoExportToKml Then
            ' Handled is set only for this item. Every other item leaves it as the host passed it.
            Handled = True
            ' Replaces the shared KmlEditor with a new editor for the current layer. When it
            ' closes, the Closing handler in mPublics disposes it and sets KmlEditor to Nothing.
            KmlEditor = New frmMapWin2KML(g_MW.Layers(g_MW.Layers.CurrentLayer), m_MapWindowForm)
            KmlEditor.Show()
        End If
        If DoExportMapToKML Then
            ' Without a LorvoBex or LorvoBexPro license found at startup, the unlock form opens
            ' instead of the export.
            If (m_bValidLicense) Then
                ExportMap.ExportMapToKml()
            Else
                Dim frm As New frmUnlockLorvoBex
                frm.Show()
            End If
        End If

        If DoGetGeImage Then
            Dim frm As New frmImageCapture()
            frm.Show()
        End If

        If DoGetGeImageColor Then
            Try
                'Create the MapContainer form and subscribe the ImageCreated event
                Dim mapWindow As New GoogleEarthTools.MapContainer
                ' The handler is attached before Show, so an image the container creates reaches
                ' LoadImageLayer, which adds it as a map layer.
                AddHandler mapWindow.ImageCreated, AddressOf LoadImageLayer

                mapWindow.Activate("shp2e")

                mapWindow.Show()
            Catch ex As Exception

            End Try
        End If
        If DoCaptureView Then
            Dim capture As New AddGeImage(Application.StartupPath, True)
            capture.CaptureGEImage()
            ' Redraws the map once the capture call has returned.
            g_MW.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Handles the container's ImageCreated event, where e.path names the image file to add as a
    ''' layer.
    ''' </summary>
    Public Sub LoadImageLayer(sender As Object, e As GoogleEarthTools.ImageLoadedArgs)

        Dim prjStr As String = g_MW.Project.ProjectProjection
        Dim prjShp2e As String = "+proj=longlat +ellps=WGS84 +datum=WGS84 +no_defs"
        ' This is an exact text comparison against the same proj4 string kmlUtil uses as its
        ' target. A project projection written with a different parameter order or spacing counts
        ' as different and leads to the prompt.
        If prjStr = prjShp2e Then
            'Add the images to this projection
            g_MW.Layers.Add(e.path)
        Else
            ' Answering No drops the image without adding a layer.
            If System.Windows.Forms.MessageBox.Show("The new Image Layer is in a different projection than this map" & _
                                       Environment.NewLine & _
                                       "You can reproject using GIS Tools --> Image --> Reproject Images" & Environment.NewLine & "Add Layer Anyway?", _
                                       "Different Projections", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then
                g_MW.Layers.Add(e.path)
            End If

        End If
    End Sub
    Public Sub LayerRemoved(ByVal Handle As Integer) Implements MapWindow.Interfaces.IPlugin.LayerRemoved
        'empty
    End Sub

    Public Sub LayersAdded(ByVal Layers() As MapWindow.Interfaces.Layer) Implements MapWindow.Interfaces.IPlugin.LayersAdded
        ' Only the first layer of the batch is checked, and an empty array raises an index error
        ' here.
        LoadTableData(Layers(0).Handle)
    End Sub

    Public Sub LayersCleared() Implements MapWindow.Interfaces.IPlugin.LayersCleared
        'empty
    End Sub

    Public Sub LayerSelected(ByVal Handle As Integer) Implements MapWindow.Interfaces.IPlugin.LayerSelected
        ' Selecting any layer that is not a point, line or polygon shapefile hides and closes an
        ' open editor.
        LoadTableData(Handle)
    End Sub

    Public Sub LegendDoubleClick(ByVal Handle As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.LegendDoubleClick
        'empty
    End Sub

    Public Sub LegendMouseUp(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.LegendMouseUp
        'empty
    End Sub

    Public Sub LegendMouseDown(ByVal Handle As Integer, ByVal Button As Integer, ByVal Location As MapWindow.Interfaces.ClickLocation, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.LegendMouseDown
        'empty
    End Sub

    Public Sub MapDragFinished(ByVal Bounds As System.Drawing.Rectangle, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.MapDragFinished
        'empty
    End Sub

    Public Sub Message(ByVal msg As String, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.Message
        'empty
    End Sub

    Public Sub MapExtentsChanged() Implements MapWindow.Interfaces.IPlugin.MapExtentsChanged

    End Sub

    Public Sub MapMouseDown(ByVal Button As Integer, ByVal Shift As Integer, ByVal x As Integer, ByVal y As Integer, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.MapMouseDown
        'empty
    End Sub

    Public Sub MapMouseMove(ByVal ScreenX As Integer, ByVal ScreenY As Integer, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.MapMouseMove
        'empty
    End Sub

    Public Sub MapMouseUp(ByVal Button As Integer, ByVal Shift As Integer, ByVal x As Integer, ByVal y As Integer, ByRef Handled As Boolean) Implements MapWindow.Interfaces.IPlugin.MapMouseUp
        'empty
    End Sub

    Public ReadOnly Property Name() As String Implements MapWindow.Interfaces.IPlugin.Name
        Get
            Return c_ButtonName
        End Get
    End Property
    Public Sub ProjectLoading(ByVal ProjectFile As String, ByVal SettingsString As String) Implements MapWindow.Interfaces.IPlugin.ProjectLoading
        'empty
    End Sub

    Public Sub ProjectSaving(ByVal ProjectFile As String, ByRef SettingsString As String) Implements MapWindow.Interfaces.IPlugin.ProjectSaving
        'empty
    End Sub

    Public ReadOnly Property SerialNumber() As String Implements MapWindow.Interfaces.IPlugin.SerialNumber
        Get
            Return "dat491"
        End Get
    End Property
    Public Sub ShapesSelected(ByVal Handle As Integer, ByVal SelectInfo As MapWindow.Interfaces.SelectInfo) Implements MapWindow.Interfaces.IPlugin.ShapesSelected
        'empty
    End Sub

    Public Sub Terminate() Implements MapWindow.Interfaces.IPlugin.Terminate
        g_MW.Toolbar.RemoveButton(c_ButtonName)
    End Sub
    Public ReadOnly Property Version() As String Implements MapWindow.Interfaces.IPlugin.Version
        Get
            Dim fv As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
            ' Joins the major, minor and build parts with dots and drops the revision. File
            ' version parts 2, 1, 5, 0 give "2.1.5".
            Return fv.FileMajorPart & "." & fv.FileMinorPart & "." & fv.FileBuildPart
        End Get
    End Property
    ''' <summary>
    ''' Returns True only for point, line and polygon shapefile layers. Any exception from the
    ''' lookup, such as a handle with no layer behind it, counts as False.
    ''' </summary>
    Private Function LayerIsShapefile(ByVal Handle As Integer) As Boolean

        Try
            Dim l As MapWindow.Interfaces.Layer = g_MW.Layers(Handle)
            Select Case l.LayerType
                Case MapWindow.Interfaces.eLayerType.PointShapefile, MapWindow.Interfaces.eLayerType.LineShapefile, MapWindow.Interfaces.eLayerType.PolygonShapefile
                    Return True
                Case Else
                    Return False
            End Select
        Catch
            Return False
        End Try

    End Function

    Private Sub LoadTableData(ByVal Handle As Integer)
        If LayerIsShapefile(Handle) Then
            ' A shapefile layer leaves an open editor as it is.
            If KmlEditor Is Nothing = False Then
            End If
        Else
            'Destroy the Table
            If KmlEditor Is Nothing = False Then
                KmlEditor.Hide()
                ' Close raises Closing, whose handler in mPublics disposes the form and clears
                ' KmlEditor, so the next export creates a new editor.
                KmlEditor.Close()
            End If
        End If

    End Sub
End Class
End Namespace
