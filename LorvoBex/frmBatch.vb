''' <summary>
''' Batch export: the user picks several shapefiles; OK raises Alarm with them. Each is then
''' written with the settings of the conversion passed in.
''' </summary>
Friend Class frmBatch

    ''' <summary>
    ''' Carries the chosen shapefile paths to Alarm handlers, in list order.
    ''' </summary>
    Friend Class ShapefileBatchEventsArgs
        Inherits EventArgs
        Friend FilesToBatch As New List(Of String)
    End Class

    Friend Event Alarm(ByVal sender As Object, ByVal e As ShapefileBatchEventsArgs)

    Private m_kml As kmlUtil

    Friend Sub New(ByVal kml As kmlUtil)
        InitializeComponent()
        m_kml = kml
        ' m_sfName of the passed conversion names the shapefile whose settings are reused.
        lblSettings.Text = "Settings of " & kml.m_sfName & " are used for each shapefile."
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Shapefiles (*.shp)|*.shp"
        dlg.Multiselect = True
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' AddRange keeps duplicates, so a file picked twice is sent twice.
            lstFiles.Items.AddRange(dlg.FileNames)
        End If
    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' SelectedIndex is -1 with nothing selected, so the click then does nothing. Each click
        ' removes at most one item.
        If lstFiles.SelectedIndex >= 0 Then lstFiles.Items.RemoveAt(lstFiles.SelectedIndex)
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim args As New ShapefileBatchEventsArgs
        For Each sFile As String In lstFiles.Items
            args.FilesToBatch.Add(sFile)
        Next
        ' The form stays open, and the event is raised even with an empty list.
        RaiseEvent Alarm(Me, args)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
