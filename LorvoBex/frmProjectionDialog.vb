''' <summary>
''' Asks for a projection (proj4 or .prj text); OK returns DialogResult.OK.
''' </summary>
Public Class frmProjectionDialog

    Public Sub SetCaptionText(ByVal sCaption As String)
        lblCaption.Text = sCaption
    End Sub

    Public Sub SetProjection(ByVal sProjection As String)
        txtProjection.Text = sProjection
    End Sub

    Public Function GetProjection() As String
        Return txtProjection.Text.Trim
    End Function
End Class
