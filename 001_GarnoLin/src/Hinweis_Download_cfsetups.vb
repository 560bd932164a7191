Public Class Hinweis_Download_cfsetups
    Private Sub Hinweis_Download_cfsetups_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        ' The 564 x 150 size matches ClientSize, so change both together.
        abrunden(Me, 0, 0, 564, 150, 20)
        CenterToParent()
    End Sub


    Private Sub btn_cancel_dl_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel_dl.Click
        ' Cancelling is delegated to Konfig.cmd_cancel_dl_Click.
        Konfig.cmd_cancel_dl_Click(sender, e)

    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.

    End Sub
End Class
