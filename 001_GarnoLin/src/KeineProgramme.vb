''' <summary>
''' Slides this notification up from just below the bottom-right of the working area, pauses, then
''' slides it back down and closes it. Timer_einblenden raises it 2 px per tick and then starts
''' Timer_auto_ausblenden, whose single tick hands over to Timer_ausblenden. Both buttons skip
''' straight to the slide-down, and the details button also shows Konfig.
''' </summary>
Public Class KeineProgramme
    Private Sub KeineProgramme_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Left = My.Computer.Screen.WorkingArea.Width - Me.Width
        ' Starts 50 px below the working area, so nothing is visible until the timer lifts it.
        Me.Top = My.Computer.Screen.WorkingArea.Height + 50
        Timer_einblenden.Enabled = True
        abrunden(cmd_Close, 0, 0, 152, 45, 10)
        abrunden(cmd_Details, 0, 0, 152, 45, 10)
        abrunden(PictureBox1, 0, 0, 233, 50, 10)
        abrunden(Me, 0, 0, 365, 260, 10)


    End Sub

    Private Sub Timer_einblenden_Tick(sender As Object, e As EventArgs) Handles Timer_einblenden.Tick
        ' With a height of 260 and a working area 1040 high, rising stops at Top 780.
        If Me.Top <= My.Computer.Screen.WorkingArea.Height - Me.Height Then     ' einblenden
            Timer_einblenden.Enabled = False
            Timer_auto_ausblenden.Enabled = True
        Else
            Me.Top = Me.Top - 2
        End If
    End Sub

    Private Sub Timer_ausblenden_Tick(sender As Object, e As EventArgs) Handles Timer_ausblenden.Tick
        ' This threshold matches the start position set in Load.
        If Me.Top >= My.Computer.Screen.WorkingArea.Height + 50 Then    ' ausblenden
            Timer_ausblenden.Enabled = False
            Me.Close()
        Else
            Me.Top = Me.Top + 2
        End If
    End Sub

    Private Sub Timer_auto_ausblenden_Tick(sender As Object, e As EventArgs) Handles Timer_auto_ausblenden.Tick
        ' Disabled first so it acts as a one-shot delay.
        Timer_auto_ausblenden.Enabled = False
        Timer_ausblenden.Enabled = True
    End Sub

    Private Sub cmd_Details_Click(sender As Object, e As EventArgs) Handles cmd_Details.Click
        Konfig.WindowState = FormWindowState.Normal
        Konfig.ShowInTaskbar = True
        Konfig.Visible = True
        ' Stops the slide-up so the two timers never move the form at the same time.
        Timer_einblenden.Enabled = False
        Timer_ausblenden.Enabled = True

    End Sub

    Private Sub cmd_Close_Click(sender As Object, e As EventArgs) Handles cmd_Close.Click
        Timer_einblenden.Enabled = False
        Timer_ausblenden.Enabled = True
    End Sub

End Class
