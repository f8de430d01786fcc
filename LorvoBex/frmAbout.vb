''' <summary>
''' An about dialog with two link labels, each given one link target in the constructor. Clicking
''' either link opens its target through the shell and closes the form.
''' </summary>
Public Class frmAbout

#Region "Initialization"
    Public Sub New()
        ' This call is required for Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

        'Add homepage links
        lblHomePage.Links.Add(0, lblHomePage.Text.Length, "http://www.projectblog.example/")
        ' Each link runs from index 0 to the label's full text length, so a click anywhere on the
        ' text raises LinkClicked with that target.
        lnkLorvoBex.Links.Add(0, lnkLorvoBex.Text.Length, "http://kmlexporter.example")

    End Sub

#End Region

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lblHomePage_LinkClicked_1(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHomePage.LinkClicked
        Dim target As String
        ' LinkData holds the target added in the constructor, and Process.Start passes it to the
        ' shell to open.
        target = CStr(e.Link.LinkData)
        System.Diagnostics.Process.Start(target)
        Me.Close()
    End Sub

    Private Sub lnkLorvoBex_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLorvoBex.LinkClicked
        Dim target As String
        target = CStr(e.Link.LinkData)
        System.Diagnostics.Process.Start(target)
        Me.Close()
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
End Class
