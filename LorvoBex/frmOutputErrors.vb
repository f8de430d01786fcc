''' <summary>
''' Displays the error text passed to LoadData in its rich text box, replacing any earlier text, and
''' closes itself when the close button is clicked.
''' </summary>
Public Class frmOutputErrors

    Private Sub frmOutputErrors_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub LoadData(ByVal sError As String)
        RichTextBox1.Text = sError
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

End Class
