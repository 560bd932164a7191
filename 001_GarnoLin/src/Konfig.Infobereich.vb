Imports GarnoLin.Module1

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    Private Sub cmd_exit_Click(sender As Object, e As EventArgs) Handles cmd_exit.Click
        ' Exit only minimizes; the SizeChanged handler then hides the window from the taskbar.
        Me.WindowState = FormWindowState.Minimized
    End Sub
    ''' <summary>
    ''' Everytime the window size changes, this method is called.
    ''' </summary>
    Private Sub Konfig_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' Nicht, während ein verborgenes Fenster wieder gezeigt wird: Mono zeigt es erst minimiert,
        ' bevor der von Wiederherstellen gesetzte Zustand Normal greift.
        If Me.WindowState = FormWindowState.Minimized And Not wirdGezeigt Then
            ' Verborgen steht das Fenster in keiner Taskleiste. ShowInTaskbar bleibt: ändert es sich,
            ' baut Mono das Fenster neu, löst Load erneut aus und verliert den Zustand Minimiert,
            ' an dem das übrige Programm erkennt, dass es im Infobereich läuft.
            Me.Hide()
        End If
    End Sub

    Dim wirdGezeigt As Boolean

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        wirdGezeigt = value And Not Me.Visible
        MyBase.SetVisibleCore(value)
        wirdGezeigt = False
    End Sub

    Public Sub WiederherstellenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WiederherstellenToolStripMenuItem.Click
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
        Me.Visible = True
        If gvDownload_cfsetups_active Then
            ' Position is stored before the notice is shown, so it opens at this window.
            XLocationStart = Me.Location.X
            YLocationStart = Me.Location.Y
            gvHinweis_Download_cfsetups.Show(Me)
        End If
    End Sub
End Class
