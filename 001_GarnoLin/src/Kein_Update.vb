''' <summary>
''' Slides a small window up from below the bottom of the working area at its right edge, keeps it
''' shown for a while, then slides it back down and closes it. Three timers hand off in a chain: the
''' show timer, then the auto-hide timer, then the hide timer. The close and details buttons jump
''' straight to the hide timer.
''' </summary>
Public Class Kein_Update

    Private Sub Timer_einblenden_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_einblenden.Tick

        ' The window moves up 2 pixels per tick and stops once its bottom edge reaches the bottom
        ' of the working area.
        If Me.Top <= My.Computer.Screen.WorkingArea.Height - Me.Height Then
            Timer_einblenden.Enabled = False
            Timer_auto_ausblenden.Enabled = True
        Else
            Me.Top = Me.Top - 2
        End If

    End Sub

    Private Sub Timer_ausblenden_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_ausblenden.Tick

        ' The window moves down 2 pixels per tick until its top is 50 pixels below the working
        ' area, where Load first placed it, and then closes.
        If Me.Top >= My.Computer.Screen.WorkingArea.Height + 50 Then
            Timer_ausblenden.Enabled = False
            Me.Close()
        Else
            Me.Top = Me.Top + 2
        End If


    End Sub

    Private Sub Timer_auto_ausblenden_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_auto_ausblenden.Tick

        ' This timer disables itself first so it fires only once and starts the hide timer a
        ' single time.
        Timer_auto_ausblenden.Enabled = False
        Timer_ausblenden.Enabled = True

    End Sub

    Private Sub cmd_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Close.Click

        ' The show timer is stopped so the two timers do not move the window in opposite
        ' directions at once.
        Timer_einblenden.Enabled = False
        Timer_ausblenden.Enabled = True

    End Sub

    Private Sub Update_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Me.Left = My.Computer.Screen.WorkingArea.Width - Me.Width
        Me.Top = My.Computer.Screen.WorkingArea.Height + 50
        Timer_einblenden.Enabled = True

        abrunden(cmd_Close, 0, 0, 152, 45, 10) 'Hier können Sie genau so Ihre Buttons abrunden
        abrunden(cmd_Details, 0, 0, 152, 45, 10) 'Hier können Sie genau so Ihre Buttons abrunden
        abrunden(PictureBox1, 0, 0, 233, 50, 10) 'Hier können Sie genau so Ihre Buttons abrunden
        abrunden(Me, 0, 0, 365, 260, 10) 'Hier können Sie genau so Ihre Buttons abrunden

    End Sub

    Private Sub cmd_Download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Konfig.cmd_Download_Click(sender, e)

    End Sub


    Private Sub cmd_Details_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Details.Click

        Konfig.WindowState = FormWindowState.Normal
        Konfig.ShowInTaskbar = True
        Konfig.Visible = True
        ' As with the close button, the show timer is stopped before the hide timer starts.
        Timer_einblenden.Enabled = False
        Timer_ausblenden.Enabled = True

    End Sub
End Class
