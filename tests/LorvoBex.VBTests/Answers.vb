Imports System.Reflection

''' <summary>
''' Answers the modal dialogs that the program opens while a test runs, as a user would, and records
''' each one: "type:caption" and, for message boxes, "message:text".
''' </summary>
Friend Class Answers
    Implements IDisposable

    Private WithEvents mTimer As New Timer
    Private ReadOnly mDone As New HashSet(Of Form)
    Friend ReadOnly Seen As New List(Of String)
    ''' <summary>Typed into the next file dialogs in turn; Nothing cancels.</summary>
    Friend ReadOnly Files As New Queue(Of String)
    Friend Folder As String
    ''' <summary>Picked in colour dialogs; Color.Empty cancels.</summary>
    Friend PickColor As Drawing.Color = Drawing.Color.FromArgb(255, 128, 0)
    ''' <summary>A test's own answers, by form type.</summary>
    Friend ReadOnly Custom As New Dictionary(Of Type, Action(Of Form))

    Friend Sub New(ByVal ParamArray files() As String)
        For Each f As String In files
            Me.Files.Enqueue(f)
        Next
        mTimer.Interval = 50
        mTimer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.Visible AndAlso Not mDone.Contains(f) AndAlso (Custom.ContainsKey(f.GetType) OrElse {"frmRegisterInfo", "MessageBoxForm", "DialogForm"}.Contains(f.GetType.Name)) Then
                ' Answered from the form's own message loop, so that a dialog it opens is answered too.
                mDone.Add(f)
                f.BeginInvoke(New Action(Sub() Answer(f)))
            End If
        Next
    End Sub

    Private Sub Answer(ByVal f As Form)
        If Custom.ContainsKey(f.GetType) Then
            Seen.Add(f.GetType.Name & ":" & f.Text)
            Custom(f.GetType)(f)
            Return
        End If
        Select Case f.GetType.Name
            Case "frmRegisterInfo"
                Seen.Add("frmRegisterInfo:" & CType(f, frmRegisterInfo).TextBox1.Text)
                CType(f, frmRegisterInfo).btnContinue.PerformClick()
            Case "MessageBoxForm"
                Seen.Add("message:" & CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Controls.OfType(Of Button).First.PerformClick()
            Case "DialogForm"
                Seen.Add("DialogForm:" & f.Text)
                Dim owner As Object = f.GetType.GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                If TypeOf owner Is FileDialog Then
                    Dim file As String = If(Files.Count > 0, Files.Dequeue, Nothing)
                    If file Is Nothing Then
                        Button(f, "Cancel").PerformClick()
                    Else
                        f.Controls.OfType(Of ComboBox).Where(Function(c) c.GetType Is GetType(ComboBox)).Last.Text = file
                        Button(f, If(TypeOf owner Is SaveFileDialog, "Save", "Open")).PerformClick()
                    End If
                Else
                    If TypeOf owner Is FolderBrowserDialog Then CType(owner, FolderBrowserDialog).SelectedPath = Folder
                    If TypeOf owner Is ColorDialog Then CType(owner, ColorDialog).Color = PickColor
                    f.DialogResult = If(PickColor.IsEmpty, DialogResult.Cancel, DialogResult.OK)
                End If
        End Select
    End Sub

    Private Shared Function Button(ByVal f As Form, ByVal text As String) As Button
        Return f.Controls.OfType(Of Button).First(Function(b) b.Text = text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
    End Sub
End Class
