''' <summary>
''' Shows the icons that lie in the given image's folder and raises PictureUpdated for the one the
''' user clicks, reported under the given image's web folder.
''' </summary>
Public Class BitmapViewerHost
    Inherits Form

    ''' <summary>
    ''' Raised once per click, just before the form closes; the args carry the clicked file name and
    ''' the folders of the image last given to setBitmap.
    ''' </summary>
    Public Event PictureUpdated(ByVal sender As Object, ByVal e As PictureSelectedEventArgs)

    Private m_oImage As BitmapViewer.NamedImage
    Private WithEvents pnlIcons As New FlowLayoutPanel

    Public Sub New()
        Me.Text = "Select Icon"
        Me.ClientSize = New Size(300, 200)
        pnlIcons.Dock = DockStyle.Fill
        pnlIcons.AutoScroll = True
        Me.Controls.Add(pnlIcons)
    End Sub

    ''' <summary>
    ''' Must run before any icon can be clicked, since Icon_Click reads m_oImage. Lists only files
    ''' directly in FileAppPath whose lower-cased extension is .png, .gif, .jpg or .ico, so
    ''' "Red.PNG" qualifies; buttons from an earlier call are cleared first.
    ''' </summary>
    Public Sub setBitmap(ByVal image As BitmapViewer.NamedImage)
        m_oImage = image
        pnlIcons.Controls.Clear()
        For Each sFile As String In IO.Directory.GetFiles(image.FileAppPath.Replace("\", IO.Path.DirectorySeparatorChar))
            Dim sExt As String = IO.Path.GetExtension(sFile).ToLower
            If sExt = ".png" Or sExt = ".gif" Or sExt = ".jpg" Or sExt = ".ico" Then
                Dim btnIcon As New Button
                btnIcon.Size = New Size(40, 40)
                ' The file name is stored as the button name, and Icon_Click reads it back as the
                ' picked file.
                btnIcon.Name = IO.Path.GetFileName(sFile)
                btnIcon.BackgroundImage = New Bitmap(sFile)
                btnIcon.BackgroundImageLayout = ImageLayout.Zoom
                AddHandler btnIcon.Click, AddressOf Icon_Click
                pnlIcons.Controls.Add(btnIcon)
            End If
        Next
    End Sub

    Private Sub Icon_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim args As New PictureSelectedEventArgs
        args.FileName = CType(sender, Button).Name
        args.FileAppPath = m_oImage.FileAppPath
        args.FileGlobalPath = m_oImage.FileGlobalPath
        args._IconType = PictureSelectedEventArgs.iconType.globalIcon
        ' FullName is built by NamedImage, which joins FileAppPath and the file name with the
        ' system's separator.
        args.FullName = New BitmapViewer.NamedImage(args.FileName, m_oImage.FileAppPath, m_oImage.FileGlobalPath, args._IconType).FullName
        RaiseEvent PictureUpdated(Me, args)
        Me.Close()
    End Sub
End Class
