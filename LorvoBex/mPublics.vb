Module mPublics

    'Handle the 'AddIn' within the MapWindow Environment
    Friend g_MW As MapWindow.Interfaces.IMapWin

    'Top level form for the application
    Friend g_MapWindowForm As System.Windows.Forms.Form
    Friend WithEvents KmlEditor As frmMapWin2KML

    ''' <summary>
    ''' Clearing the reference here lets later "Is Nothing" checks treat a closed editor as gone.
    ''' </summary>
    Private Sub KmlEditor_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles KmlEditor.Closing
        KmlEditor.Dispose()
        KmlEditor = Nothing
    End Sub

End Module
