Imports System.Globalization       'These are needed for GetJpegProperties
Imports System.IO                  'These are needed for GetJpegProperties

''' <summary>
''' Tool window that tracks the viewer's extents once a second and, on Capture, saves a levelled
''' screenshot with .prj and world files beside it.
''' </summary>
Public Class frmImageCapture

    Dim kh As EARTHLib.IKHInterface
    Dim khViewExtents As EARTHLib.IKHViewExtents
    Dim khViewInfo As EARTHLib.IKHViewInfo
    Dim m_bValidLicense As Boolean = False
    Dim m_bLicenseIsDemo As Boolean = False
    Dim m_sLicenseInfo As String = ""
    Dim North As Double
    Dim West As Double
    Dim East As Double
    Dim South As Double
    Dim khNW() As Double    'Coordinates of North West corner of rectangular view, in latitude-longitude degrees
    Dim khSW() As Double    'Coordinates of South West corner of rectangular view, in latitude-longitude degrees
    Dim khNE() As Double    'Coordinates of North East corner of rectangular view, in latitude-longitude degrees
    Dim khSE() As Double    'Coordinates of South East corner of rectangular view, in latitude-longitude degrees

    ' ** preliminary version on VB program that captures image from Google Earth
    '    image coordinates read through Google Earth API from the current view
    '    image captured directly from the screen

    Public Sub New()

        InitializeComponent()

        'create KH interface
        kh = New EARTHLib.KHInterface

        'set view
        Try
            ' A failure here is caught so the form still opens; Timer1 keeps showing the waiting
            ' message until the viewer answers.
            khViewInfo = kh.currentView(1) 'KH_ALT_MODE_CLAMPED_TO_GROUND)    set to clamp the view to the ground (used when viewing imagery), but automatically adjust to the surface buildings

        Catch ex As Exception
            kh.SetRenderWindowSize(100, 90)
        End Try

    End Sub

    ''' <summary>
    ''' An Evaluation licence forces m_bValidLicense False and m_bLicenseIsDemo True, so Capture
    ''' still proceeds as a demo. m_bLicenseIsDemo is only ever set True, so it stays set for the
    ''' life of the form.
    ''' </summary>
    Private Sub CheckLicense()
        If SetLicsenseInfo() = False Then   'License file is invalid
            If m_sLicenseInfo = "Expired" Then  'License file is invalid because it has expired
                LicenseAlert()
                Me.TopLevel = False
            End If
        End If
        SetLicsenseInfo()

        If m_sLicenseInfo = "Evaluation" Then
            Me.Text = "LorvoBex Evaluation"
            m_bValidLicense = False
            m_bLicenseIsDemo = True
            SetLicsenseInfo()
            If m_sLicenseInfo = "Evaluation" Then
                Me.Text = "GE Image Capture"
                m_bValidLicense = False
                m_bLicenseIsDemo = True
            Else
                Me.Text = "GE Image Capture"
            End If
        End If
        If m_sLicenseInfo = "Expired" Then
            Me.Text = "Expired"
        End If

    End Sub

    ''' <summary>
    ''' The licence file sits beside the assembly, e.g. ...\LorvoBex.dll becomes
    ''' ...\lorvobex.dat. Any exception reports "missing" and returns False.
    ''' </summary>
    Private Function SetLicsenseInfo() As Boolean

        'Check for valid license information
        Dim licenseFile As String
        licenseFile = Reflection.Assembly.GetExecutingAssembly.Location.ToString
        licenseFile = licenseFile.Replace("LorvoBex.dll", "lorvobex.dat")
        Try
            Dim eLicense As New LorvoBex.EncyptedLicense(licenseFile)
            If eLicense.HasValidLicense Then
                m_bValidLicense = True
                m_sLicenseInfo = eLicense.LicenseType
                Return True
            Else
                m_bValidLicense = False
                m_sLicenseInfo = eLicense.LicenseType
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show("Error Setting License Information:  " & ex.Message)
            m_bValidLicense = False
            m_sLicenseInfo = "missing"  ' add missing license file to license type
            Return False
        End Try

    End Function

    Private Sub LicenseAlert()
        Dim oRegisterForm As New frmRegisterInfo
        oRegisterForm.IsDemo = m_bLicenseIsDemo
        oRegisterForm.SetInfo()
        oRegisterForm.ShowDialog()

    End Sub

    ''' <summary>
    ''' Runs every 1000 ms and shows the viewer's extents; btnCapture_Click reads them again after
    ''' levelling.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Try
            khViewExtents = kh.currentViewExtents
            txtMaxY.Text = khViewExtents.North.ToString
            txtMaxX.Text = khViewExtents.West.ToString
            txtMinY.Text = khViewExtents.South.ToString
            txtMinX.Text = khViewExtents.East.ToString
            If lblImageCoords.Text = "Waiting for Google Earth to initialize ..." Then
                lblImageCoords.Text = ""
            End If
        Catch ex As Exception
            lblImageCoords.Text = "Waiting for Google Earth to initialize ..."
        End Try

    End Sub

    Private Sub btnCapture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCapture.Click

        Call CheckLicense()
        ' Only a valid licence or a demo licence gets past this point.
        If m_bValidLicense = False And m_bLicenseIsDemo = False Then
            Exit Sub
        End If

        lblImageCoords.Text = "Please Wait ...."
        ' Lets the label repaint before the blocking viewer calls below.
        System.Windows.Forms.Application.DoEvents()

        Dim tiltZero As Boolean = True      'Shows whether tilt is zero
        Dim azimuthZero As Boolean = True   'Shows whether azimuth  is zero.

        Try
            khViewInfo = kh.currentView(0)  'current view info

            'Check if KH tilt parameter is zero
            If khViewInfo.Tilt > 0.0001 Then tiltZero = False
            ' Azimuth is tested in both directions. Values within 0.0001 of zero count as level.
            ' If currentView throws, both flags stay True and the view is not changed.
            If khViewInfo.Azimuth > 0.0001 Or khViewInfo.Azimuth < -0.0001 Then azimuthZero = False

        Catch ex As Exception
        End Try

        'If KH tilt or azimuth parameters are not zero, set them to zero

        If tiltZero = False Or azimuthZero = False Then
            Dim khViewInfoNEW As New EARTHLib.KHViewInfo
            khViewInfoNEW = kh.currentView(1)   'current view info
            khViewInfoNEW.Azimuth = 0 'view azimuth
            khViewInfoNEW.Tilt = 0  'view tilt (a tilt of "0" is vertically down; a tilt of "90" is parallel to the sea level)

            kh.setView(khViewInfoNEW, 1, 5) 'set the new view parameters
            System.Threading.Thread.Sleep(5000) 'wait out the 5 second transition
        End If

        'Save the original image coordinates
        khViewExtents = kh.currentViewExtents
        North = khViewExtents.North
        West = khViewExtents.West
        South = khViewExtents.South
        East = khViewExtents.East

        ' Must run after setView so the corners belong to the levelled view.
        Call CaptureScreenCoords()

        Dim strImageName As String
        strImageName = GetOutputInfo()
        ' An empty name means the dialog was cancelled.
        If strImageName.Length > 0 Then
            kh.SaveScreenShot(strImageName, 100)

            Dim strWorldfile As String
            Dim strProjfile As String
            Dim strExt As String
            strWorldfile = System.IO.Path.GetDirectoryName(strImageName)
            strExt = System.IO.Path.GetFileNameWithoutExtension(strImageName)
            'Write projection file.
            Dim sPRJFile As StreamWriter
            ' The .prj takes the image's base name, e.g. C:\maps\view.jpg gives C:\maps\view.prj.
            sPRJFile = New StreamWriter(strWorldfile & "\" & strExt & ".prj")
            strProjfile = "GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137,298.257223563]],PRIMEM[""Greenwich"",0],UNIT[""Degree"",0.017453292519943295]]"
            sPRJFile.WriteLine(strProjfile)
            sPRJFile.Close()

            lblImageCoords.Text = "Capture Complete"

            ' Comes after SaveScreenShot because it opens the saved JPEG to read its pixel size.
            Call GetJpegProperties(strImageName)  'Create the world file.

        Else
            lblImageCoords.Text = "Capture Cancelled"
        End If

    End Sub

    ''' <summary>
    ''' Screen coordinates run from -1 to 1 on each axis, with (-1, 1) at the upper left. Index 0 of
    ''' each result is used as latitude and index 1 as longitude.
    ''' </summary>
    Private Sub CaptureScreenCoords()
        Dim khXcoord As Double
        Dim khXcoordOne As Double
        khXcoordOne = 1
        khXcoord = -1
        'Save the corners of the GE screen view bounding rectangle
        khNW = kh.GetPointOnTerrainFromScreenCoords(khXcoord, khXcoordOne) 'Upper Left corner of view
        khSW = kh.GetPointOnTerrainFromScreenCoords(khXcoord, khXcoord) 'Lower Left corner of view
        khNE = kh.GetPointOnTerrainFromScreenCoords(khXcoordOne, khXcoordOne) 'Upper Right corner of view
        khSE = kh.GetPointOnTerrainFromScreenCoords(khXcoordOne, khXcoord) 'Lower Right corner of view
    End Sub
    Private Function SaveScreenShot(ByVal path As String) As Boolean

        Dim geApp As EARTHLib.ApplicationGE
        Dim _plugin As ScreenShot.ScreenCapture
        Dim result As Boolean = False

        geApp = New EARTHLib.ApplicationGE
        Me.Visible = False

        _plugin = New LorvoBex.ScreenShot.ScreenCapture
        _plugin.CaptureWindowToFile(geApp.GetRenderHwnd, path, System.Drawing.Imaging.ImageFormat.Jpeg)
        Me.Visible = True
    End Function
    Private Function GetOutputInfo() As String
        Dim dlg As SaveFileDialog = New SaveFileDialog()
        dlg.Filter = "jpg (*.jpg)|*.jpg"
        dlg.FilterIndex = 2
        If (dlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Dim sDBaseName As String = dlg.FileName
            If sDBaseName.Length > 0 Then
                Return sDBaseName
            End If
        End If

        Return ""

    End Function

    Private Sub GetJpegProperties(ByVal sPath As String)
        ' Keeps the decimal separator "." whatever the current culture is.
        Dim ne As NumberFormatInfo = New CultureInfo("en-US", False).NumberFormat   'These are needed for converting to US decimal separator.
        ne.NumberDecimalSeparator = "."

        Dim pixelWidth As Double        'Pixel width in vertical direction
        Dim pixelHeight As Double       'Pixel height in horizontal direction
        Dim topLeftLong As Double       'Northing of the centre of the upper left pixel
        Dim topLeftLat As Double        'Easting of the centre of the upper left pixel
        Dim eastingDifference As Double 'Difference in easting coordinate
        Dim northingDifference As Double    'Difference in northing coordinate
        Dim worldFileStream As FileStream
        Dim zeroText As String


        'Part 1.
        'Determine pixel width and height
        Dim image As New System.Drawing.Bitmap(sPath)
        eastingDifference = khNW(1) - khNE(1) 'Difference in easting coordinates
        northingDifference = khNW(0) - khSW(0)   'Difference in northing coordinates
        ' Sqrt of a square gives the absolute value. E.g. NW lon -1.0, NE lon 1.0 and 800 px give
        ' |-2.0 / 800| = 0.0025.
        pixelWidth = Math.Sqrt(((eastingDifference / image.Width) ^ 2))
        pixelHeight = Math.Sqrt(((northingDifference / image.Height) ^ 2))
        image.Dispose()

        'Part 2.
        'Calculate top left corner coordinate
        topLeftLong = khNW(0) - (pixelHeight / 2)
        topLeftLat = khNW(1) + (pixelWidth / 2)

        'Part 3.
        'Create world file
        If System.IO.File.Exists(sPath & "w") = True Then
            System.IO.File.Delete(sPath & "w")
        End If

        worldFileStream = System.IO.File.Create(sPath & "w")

        zeroText = "0.0000000"
        AddText(worldFileStream, pixelWidth.ToString("0.#################", ne) & vbNewLine)    'Difference in longitude for different columns
        AddText(worldFileStream, zeroText.ToString(ne) & vbNewLine)    'Reflection or rotation (set to 0 for no reflection, ..)
        AddText(worldFileStream, zeroText.ToString(ne) & vbNewLine)    'Reflection or rotation (set to 0 for no reflection, ..)
        ' The leading "-" is a literal in the format, so this line is always written negative.
        ' pixelHeight itself is never negative.
        AddText(worldFileStream, pixelHeight.ToString("-0.#################", ne) & vbNewLine)    'Difference in latitude for different rows
        ' "##" drops a zero integer part, e.g. 0.5 is written ".5".
        AddText(worldFileStream, topLeftLat.ToString("##.#################", ne) & vbNewLine)    'Easting of the centre of the upper left pixel
        AddText(worldFileStream, topLeftLong.ToString("##.#################", ne) & vbNewLine)    'Northing of the centre of the upper left pixel

        worldFileStream.Close()

    End Sub

    ' Code used in GetJpegProperties
    Private Shared Sub AddText(ByVal fs As FileStream, ByVal value As String)
        ' GetBytes never emits the byte-order mark, so no BOM reaches the file.
        Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(value)
        fs.Write(info, 0, info.Length)
    End Sub


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub

    Private Sub btnCreateWordFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetJpegProperties("C:\_aImageTest\GE_IMAGE3")
    End Sub

End Class
