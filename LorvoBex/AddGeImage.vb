''' <summary>
''' Captures the current Google Earth view as a JPEG and adds it to the MapWindow map as an image
''' layer. CaptureGEImage runs KhCapture, which first levels the view if it is rotated or tilted and
''' then stores the view's bounds in the North, West, East and South fields. GetOutputInfo picks the
''' file name, and the screenshot is saved there. GetJpegProperties then combines the stored bounds
''' with the image size to write a world file beside it, and OpenImage loads the image, so the
''' bounds must be set before that step.
''' </summary>
Friend Class AddGeImage
    Private kh As New EARTHLib.KHInterface
    Private khViewExtents As EARTHLib.IKHViewExtents
    Private khViewInfo As EARTHLib.IKHViewInfo
    Private mOutputDirectory As String = ""
    ''' <summary>
    ''' True reuses Image0.jpg for every capture, and False picks the next free number.
    ''' </summary>
    Private mOverWrite As Boolean = True

    ''' <summary>
    ''' Set in KhCapture just before the screenshot and read by GetJpegProperties.
    ''' </summary>
    Private North As Double
    Private West As Double
    Private East As Double
    Private South As Double
    Friend Sub New(ByVal outPath As String, ByVal OverWrite As Boolean)
        mOutputDirectory = outPath
        mOverWrite = OverWrite
    End Sub
    Private Sub OpenImage(ByVal path As String)
        Dim img As New MapWinGIS.Image
        img.Open(path, MapWinGIS.ImageType.JPEG_FILE, False, Nothing)
        Dim lay As MapWindow.Interfaces.Layer = g_MW.Layers.Add(img)
    End Sub
    Private Sub OrientClint()
        Dim clView As New EARTHLib.KHViewInfo

        clView = kh.currentView(EARTHLib.KHAltitudeModeEnum.khAltitudeModeGroundRelative)
        ' Zero azimuth and tilt give a north-up view looking straight down, so the extents box
        ' lines up with the screenshot's edges.
        clView.Azimuth = 0
        clView.Tilt = 0
        kh.setView(clView, EARTHLib.KHAltitudeModeEnum.khAltitudeModeGroundRelative, 3)
        System.Threading.Thread.Sleep(3000) 'wait out the 3 second transition before the extents are read
    End Sub
    Private Sub KhCapture()
        Dim bComplete As Boolean = True
        Dim bresult As Boolean = True

        Dim khViewExtents As EARTHLib.KHViewExtents
        Dim khViewInfo As New EARTHLib.KHViewInfo

        khViewInfo = kh.currentView(EARTHLib.KHAltitudeModeEnum.khAltitudeModeGroundRelative)
        ' A tilt above 0.0001 or an azimuth outside ±0.0001 triggers OrientClint and its wait.
        ' Otherwise the view is used as it is.
        If khViewInfo.Tilt > 0.0001 Then
            bComplete = False
        End If
        If khViewInfo.Azimuth > 0.0001 Or khViewInfo.Azimuth < -0.0001 Then
            bresult = False
        End If
        If bComplete = False Or bresult = False Then
            OrientClint()
        End If

        ' Read only after any reorientation, so the bounds describe what the screenshot shows.
        khViewExtents = kh.currentViewExtents

        West = khViewExtents.West
        North = khViewExtents.North
        East = khViewExtents.East
        South = khViewExtents.South

        Dim sout As String
        sout = GetOutputInfo()
        kh.SaveScreenShot(sout, 100)
        GetJpegProperties(sout)
        OpenImage(sout)
    End Sub
    Friend Sub CaptureGEImage()
        KhCapture()
    End Sub
    Private Function GetOutputInfo() As String
        Dim bCheck As Boolean
        Dim sFilePrefix As String = "Image"
        Dim sOut As String = mOutputDirectory
        CreateOutputFolder(sOut)
        Dim iCount As Integer = 0
        Dim sFilePath As String = sOut & "\" & sFilePrefix & iCount.ToString & ".jpg"
        bCheck = True
        ' Example: with Image0.jpg and Image1.jpg present and overwrite off, the result is
        ' Image2.jpg. With overwrite on, the result is Image0.jpg, after it and its .jpgw file are
        ' deleted.
        While bCheck = True
            If System.IO.File.Exists(sFilePath) Then
                If mOverWrite = True Then
                    System.IO.File.Delete(sFilePath)
                    System.IO.File.Delete(sFilePath & "w")
                    sFilePath = sOut & "\" & sFilePrefix & iCount.ToString & ".jpg"
                    bCheck = False
                Else
                    iCount = iCount + 1
                    sFilePath = sOut & "\" & sFilePrefix & iCount.ToString & ".jpg"
                End If
            Else
                bCheck = False
            End If
        End While

        Return sFilePath
    End Function
    Private Sub CreateOutputFolder(ByVal sPath As String)
        If System.IO.Directory.Exists(sPath) Then
            Exit Sub
        End If
        System.IO.Directory.CreateDirectory(sPath)
    End Sub
    Private Sub GetJpegProperties(ByVal sPath As String)
        Dim jpegImage As System.Drawing.Bitmap
        ' Reading the bytes first means the bitmap does not keep the JPEG file open.
        jpegImage = New System.Drawing.Bitmap(New System.IO.MemoryStream(System.IO.File.ReadAllBytes(sPath)))
        Dim PWY As Double
        Dim PWX As Double
        sPath = sPath
        ' Units per pixel. Example: North 40, South 39 and a 500 pixel height give PWY 0.002 and
        ' coordy 39.999, the centre of the top row.
        PWY = (North - South) / jpegImage.Height
        PWX = (East - West) / jpegImage.Width
        jpegImage.Dispose()
        Dim coordy As Double
        Dim coordx As Double
        coordy = North - PWY / 2
        coordx = West + PWX / 2

        If System.IO.File.Exists(sPath & "w") Then
            System.IO.File.Delete(sPath & "w")
        End If
        Dim fs As System.IO.FileStream
        fs = System.IO.File.Create(sPath & "w")
        ' World file order is pixel width, two zero rotation terms, negative pixel height, then x
        ' and y of the top-left pixel's centre.
        AddText(fs, PWX.ToString("0.#############", System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine)
        AddText(fs, "0.0000000" & System.Environment.NewLine)
        AddText(fs, "0.0000000" & System.Environment.NewLine)
        AddText(fs, PWY.ToString("-0.#############", System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine)
        AddText(fs, coordx.ToString(System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine)
        AddText(fs, coordy.ToString(System.Globalization.CultureInfo.InvariantCulture) & System.Environment.NewLine)
        fs.Close()
    End Sub
    Public Shared Sub AddText(ByVal fs As System.IO.FileStream, ByVal value As String)
        ' GetBytes writes no byte-order mark, even with True passed.
        Dim info As Byte() = New System.Text.UTF8Encoding(True).GetBytes(value)
        fs.Write(info, 0, info.Length)
    End Sub
End Class
