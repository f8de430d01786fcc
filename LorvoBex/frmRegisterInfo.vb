''' <summary>
''' Shows the registration notice and closes once an unlock succeeds or the web link is opened. Set
''' IsDemo before calling SetInfo, because SetInfo chooses its message from it. The unlock dialog is
''' given this form, and within this class only the Register property can set the flag to True after
''' btnRegister_Click resets it.
''' </summary>
Public Class frmRegisterInfo

    Private m_bIsRegistered As Boolean = False
    Private m_bIsDemo As Boolean = False

    Friend Property IsDemo() As Boolean
        Get
            Return m_bIsDemo
        End Get
        Set(ByVal bIsDemo As Boolean)
            m_bIsDemo = bIsDemo
        End Set
    End Property

    Friend Sub SetInfo()
        If m_bIsDemo Then
            TextBox1.Text = "LorvoBex is Shareware. This is an unregistered copy of LorvoBex." & _
                            "  It will operate in Evaluation mode until it is registered.  A fully functional " & _
                            "version is available by clicking 'Register' below."
        Else
            TextBox1.Text = "Your LorvoBex Evaluation has expired.  A fully functional version is " & _
                            "available by clicking 'Register' below."
            ' Only the expired case clears the second box. In demo mode it keeps its designer
            ' text.
            TextBox2.Text = ""
        End If
    End Sub

    Private Sub frmRegisterInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The link covers the whole label text, so any click passes the stored address as
        ' LinkData.
        lnkLorvoBex.Links.Add(0, lnkLorvoBex.Text.Length, "http://www.gis-globe-tools.example")
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        Me.Close()
    End Sub

    Private Sub btnRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRegister.Click
        Dim dlgUnlockLorvoBex As LorvoBex.frmUnlockLorvoBex
        ' Reset first so that True left from an earlier attempt cannot close the form after a
        ' cancelled unlock.
        m_bIsRegistered = False
        dlgUnlockLorvoBex = New LorvoBex.frmUnlockLorvoBex
        dlgUnlockLorvoBex.SetParentForm(Me)
        dlgUnlockLorvoBex.ShowDialog()
        If m_bIsRegistered = True Then
            Me.Close()
        End If
    End Sub

    Friend Property Register() As Boolean
        Get
            Return m_bIsRegistered
        End Get
        Set(ByVal value As Boolean)
            m_bIsRegistered = value
        End Set
    End Property

    Private Sub lnkLorvoBex_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkLorvoBex.LinkClicked
        ' The link data goes to Process.Start, which opens it with the shell's default handler.
        Dim target As String = CType(e.Link.LinkData, String)
        System.Diagnostics.Process.Start(target)
        Me.Close()
    End Sub

End Class
