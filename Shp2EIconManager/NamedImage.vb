Namespace BitmapViewer
    ''' <summary>
    ''' An icon file: its name, the local folder it is read from and the web folder its KML href
    ''' points at.
    ''' </summary>
    Public Class NamedImage
        Public FileName As String
        Public FileAppPath As String
        Public FileGlobalPath As String
        Public FullName As String
        Public IconType As PictureSelectedEventArgs.iconType

        Public Sub New(ByVal fileName As String, ByVal fileAppPath As String, ByVal fileGlobalPath As String, ByVal iconType As PictureSelectedEventArgs.iconType)
            Me.FileName = fileName
            Me.FileAppPath = fileAppPath
            Me.FileGlobalPath = fileGlobalPath
            ' The code joins paths with "\"; the image is opened where the system puts it.
            Me.FullName = (fileAppPath & "\" & fileName).Replace("\"c, IO.Path.DirectorySeparatorChar)
            Me.IconType = iconType
        End Sub
    End Class
End Namespace
