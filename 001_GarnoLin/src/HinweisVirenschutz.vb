Public Class HinweisVirenschutz
    Private Sub btn_cancel_Click(sender As System.Object, e As System.EventArgs) Handles btn_cancel.Click
        Me.Dispose()
    End Sub

    Private Sub btn_ok_Click(sender As System.Object, e As System.EventArgs) Handles btn_ok.Click
        Me.Dispose()
    End Sub

    Private Sub btn_info_Click(sender As System.Object, e As System.EventArgs) Handles btn_info.Click
        Dim pro As New ProcessStartInfo
        pro.FileName = System.Windows.Forms.Application.StartupPath & "\SumatraPDF.exe"
        pro.Arguments = """" & System.Windows.Forms.Application.StartupPath & "\" & "Deaktivierung_Virenschutz.pdf" & """"
        pro.WindowStyle = ProcessWindowStyle.Normal
        ' Blocks until the viewer exits, so this dialog stays unresponsive meanwhile. The
        ' document path is quoted so spaces in it survive.
        Process.Start(pro).WaitForExit()
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.

    End Sub

    Public Sub New(ByVal caption As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Appends to the designer text "Update für: ", so the caption follows that prefix.
        Label1.Text += caption

        ' Fügen Sie Initialisierungen nach dem Aufruf InitializeComponent() hinzu.

    End Sub

End Class
