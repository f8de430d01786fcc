''' <summary>
''' The icon picked in the viewer. A globalIcon's href is FileGlobalPath &amp; "/" &amp; FileName.
''' </summary>
Public Class PictureSelectedEventArgs
    Inherits EventArgs

    Public Enum iconType
        Image
        globalIcon
    End Enum

    Public FileAppPath As String
    Public FileGlobalPath As String
    Public FileName As String
    Public FullName As String
    Public _IconType As iconType
End Class
