' Handles the end of the setup download and a few window and menu actions of the configuration
' form. When the download worker finishes, its completion handler resets the shared transfer state
' and re-enables the controls. It then reports a cancel, full or error status for the run and
' writes the log, and only at the end clears the active flag. LocationChanged keeps the download
' hint window at the same offset from the form while it is shown. Other handlers build a text file
' of update links from the grid, show a wait dialog from a worker thread and close it again, check
' a single web link, and start a test download worker.
Imports QuaroZo.Commons
Imports System.Net
Imports Microsoft.Win32.TaskScheduler
Imports System.Math
Imports Windows7.DesktopIntegration

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs after worker_cfsetups finishes, whether it completed, failed or was canceled. The order
    ''' matters: the UI and timers are restored first, then the partly downloaded file is removed on
    ''' cancel, then one status report is sent and logged. gvDownload_cfsetups_active is cleared
    ''' last, so it stays set until all of this is done.
    ''' </summary>
    Private Sub worker_cfsetups_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles worker_cfsetups.RunWorkerCompleted

        'Stopwatch und progressbar wieder zurück stellen
        timer.Stop()
        ' The URL, target and byte counters are shared with the download code and are cleared so
        ' that no values from this run remain.
        url = ""
        des = ""
        readBytes = 0
        curBytes = 0
        totBytes = 0

        ToolStrip_btn_cancel.Visible = False
        ToolStrip_lbl_download.Visible = False
        ToolStrip_lbl_Download_File.Visible = False


        ToolStripProgressBar.Visible = False
        txt_std_check.Enabled = True
        Chk_timer.Enabled = True
        chk_start_logon.Enabled = True
        cmd_save_settings.Enabled = True
        cmd_exit.Enabled = True

        lbl_fehler_check.Visible = False
        lbl_fehler_check.Text = ""
        lbl_fehler_check.Font = New Font(Me.lbl_fehler_check.Font, FontStyle.Regular)

        '=========================================================================
        'Download-Hinweis verbergen
        gvHinweis_Download_cfsetups.Visible = False

        'Buttons freigeben
        Panel_Main.Enabled = True

        'Install-Link wieder auf blau setzen...
        For i = 0 To DGV_Installed.Rows.Count - 1

            'Check-Link wieder auf blau setzen...
            Dim colcheck As DataGridViewLinkColumn = DirectCast(Me.DGV_Installed.Columns("Check"), DataGridViewLinkColumn)
            ' Link colours belong to the whole column, not to a cell, so setting them inside the
            ' loop repeats the same assignment for every row.
            colcheck.LinkColor = Color.Blue
            colcheck.VisitedLinkColor = Color.Blue
            colcheck.ActiveLinkColor = Color.Blue

            'Open-Folder wieder auf blau setzen...
            Dim colopen As DataGridViewLinkColumn = DirectCast(Me.DGV_Installed.Columns("open_folder"), DataGridViewLinkColumn)
            ' Open-folder and install links are turned blue only if at least one row has a
            ' non-empty value in that column. If every cell is empty, the column keeps its earlier
            ' colour.
            If Me.DGV_Installed.Item(Me.DGV_Installed.Columns("open_folder").Index, i).Value <> "" Then
                colopen.LinkColor = Color.Blue
                colopen.VisitedLinkColor = Color.Blue
                colopen.ActiveLinkColor = Color.Blue
            End If

            'Install-Link wieder auf blau setzen...
            Dim colInstall As DataGridViewLinkColumn = DirectCast(Me.DGV_Installed.Columns("install"), DataGridViewLinkColumn)
            If Me.DGV_Installed.Item(Me.DGV_Installed.Columns("install").Index, i).Value <> "" Then
                colInstall.LinkColor = Color.Blue
                colInstall.VisitedLinkColor = Color.Blue
                colInstall.ActiveLinkColor = Color.Blue
            End If
        Next

        'Warnung anzeigen, falls Speicherplatz zu klein
        gvCloseAllowed = True

        icon_app_tray.Text = "CF Download Manager"


        ' The free-space warning is shown as a modal dialog owned by this form, and only when the
        ' form is not minimized.
        If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized And gvDownloadFailedLessFreeSpace Then
            gvHinweis_Speicherplatz.ShowDialog(Me)
        End If


        If Chk_timer.Checked = True Then
            Timer_auto_check.Enabled = True
            ' Hours are converted to milliseconds for the timer. For example, "2" in the text box
            ' gives an interval of 7,200,000 ms. CInt needs txt_std_check to hold a number.
            Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000
            Timer_next_check.Enabled = True
            lbl_next_check.Visible = True
            ' The countdown is kept in seconds, so the same "2" gives 7200.
            gvNextCheckIn = CDbl(txt_std_check.Text) * 3600
        End If

        ' Since Checked is a Boolean, exactly one of these two blocks runs.
        If Chk_timer.Checked = False Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If

        If gvDownload_cfsetups_canceled = True Then

            'Schleife, damit Datei auf jeden Fall gelöscht wird
            While IO.File.Exists(gvlast_downloaded_file) = True
                ' The loop only ends once the file no longer exists. Every failed delete is
                ' swallowed and retried after 50 ms, and a log line is written only after a delete
                ' that succeeded.
                Try
                    Threading.Thread.Sleep(50)
                    IO.File.Delete(gvlast_downloaded_file)
                    gvfs = IO.File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   worker_cfsetups_RunWorkerCompleted: Datei '" & gvlast_downloaded_file & "' wurde gelöscht, da Downloadvorgang abgebrochen wurde")
                    gvfs.Close()
                Catch ex As Exception
                End Try
            End While


            ' A canceled run sends only this cancel report, not the full or error report below.
            If gvUseSSL = True Then
                ' The timestamp fields are not zero-padded. For example, 9 hours, 5 minutes and 3
                ' seconds are sent as "9:5:3".
                MySQL_Zugriff("https://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&cancel=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            Else
                MySQL_Zugriff("http://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&cancel=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            End If
        End If

        ' A run that was not canceled and had no download errors sends the full report. A run that
        ' was not canceled but had errors falls into the ElseIf and sends the error report
        ' instead.
        If gvDownload_cfsetups_canceled = False And gvDownloadErrorCounter = 0 Then
            If gvUseSSL = True Then
                MySQL_Zugriff("https://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&full=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            Else
                MySQL_Zugriff("http://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&full=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            End If
        ElseIf gvDownload_cfsetups_canceled = False Then
            If gvUseSSL = True Then
                MySQL_Zugriff("https://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&error=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            Else
                MySQL_Zugriff("http://download.updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups&status=Ende&error=X&dltime=" & DateAndTime.Now.Year & "-" & DateAndTime.Now.Month & "-" & DateAndTime.Now.Day & " " & DateAndTime.Now.Hour & ":" & DateAndTime.Now.Minute & ":" & DateAndTime.Now.Second)
            End If
        End If


        'Logdatei schreiben
        '==================
        gvfs = IO.File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   worker_cfsetups_RunWorkerCompleted: Ende Download Worker")
        gvfs.Close()

        ' Cleared after the log line is written, so the flag does not drop before the status
        ' report and the log are finished.
        gvDownload_cfsetups_active = False


    End Sub


    ''' <summary>
    ''' Moves the download hint window by the same amount the form moved. The move is measured from
    ''' XLocationStart and YLocationStart. Each axis is handled as a distance plus a direction flag.
    ''' </summary>
    Private Sub Konfig_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        Dim XDifference, YDifference As Integer
        Dim Xpos, YPos As Boolean
        XDifference = 0 : YDifference = 0 : Xpos = False : YPos = False
        If Me.Visible = True Then
            ' Example: if the start X is 100 and the form moves to 130, the difference is 30, so
            ' the hint moves right by 30 and the start becomes 130. If the form moves to 80
            ' instead, the difference of -20 is flipped to 20, Xpos is set, and the hint moves
            ' left by 20.
            XDifference = Location.X - XLocationStart
            YDifference = Location.Y - YLocationStart
            If XDifference < 0 Then
                XDifference = XDifference * (-1)
                Xpos = True
            End If

            ' The baseline is only updated while the hint is visible. Moves made while it is
            ' hidden build up and are applied all at once on the next move made while it is
            ' visible.
            If gvHinweis_Download_cfsetups.Visible = True And Xpos = False Then
                gvHinweis_Download_cfsetups.Location = New Point(gvHinweis_Download_cfsetups.Location.X + XDifference, gvHinweis_Download_cfsetups.Location.Y)
                XLocationStart = XLocationStart + XDifference
            ElseIf gvHinweis_Download_cfsetups.Visible = True And Xpos Then
                gvHinweis_Download_cfsetups.Location = New Point(gvHinweis_Download_cfsetups.Location.X - XDifference, gvHinweis_Download_cfsetups.Location.Y)
                XLocationStart = XLocationStart - XDifference
            End If


            If YDifference < 0 Then
                YDifference = YDifference * (-1)
                YPos = True
            End If

            If gvHinweis_Download_cfsetups.Visible = True And YPos = False Then
                gvHinweis_Download_cfsetups.Location = New Point(gvHinweis_Download_cfsetups.Location.X, gvHinweis_Download_cfsetups.Location.Y + YDifference)
                YLocationStart = YLocationStart + YDifference
            ElseIf gvHinweis_Download_cfsetups.Visible = True And YPos Then
                gvHinweis_Download_cfsetups.Location = New Point(gvHinweis_Download_cfsetups.Location.X, gvHinweis_Download_cfsetups.Location.Y - YDifference)
                YLocationStart = YLocationStart - YDifference
            End If

        End If
    End Sub

    ''' <summary>
    ''' Rebuilds a text file in gvDL_Verz that lists the download links for every program in the
    ''' grid whose available version is not current. It then opens that file.
    ''' </summary>
    Private Sub LinksDerUpdatesAnzeigenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles LinksDerUpdatesAnzeigenToolStripMenuItem.Click
        Try
            If IO.Directory.Exists(gvDL_Verz) = False Then
                GarnoLin.Ordner_erstellen(gvDL_Verz)
            End If

        Catch ex As Exception
            MessageBox.Show("Der Ordner '" & gvDL_Verz & "' konnte nicht erstellt werden.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return
        End Try

        Try
            If IO.File.Exists(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt") = True Then
                ' The old file is deleted first because each section below is appended, so
                ' leftover content from an earlier run would otherwise remain.
                IO.File.Delete(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
            End If

        Catch ex As Exception
            MessageBox.Show("Die Datei '" & gvDL_Verz & "\Links der verfügbaren Programmupdates.txt' konnte nicht gelöscht werden.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return
        End Try


        Try
            For i = 0 To DGV_Installed.Rows.Count - 1
                ' Names are matched exactly, including the leading space. "aktuell     " is also
                ' compared with its trailing spaces, so any other text in that cell counts as an
                ' update being available.
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental/ortho Express" And DGV_Installed.Item(DGV_Installed.Columns("available_version").Index, i).Value <> "aktuell     " Then
                    ' The file is opened and closed for each section, so each program's block is
                    ' written to disk on its own. A program name that appears in two rows is
                    ' written twice.
                    gvfs = IO.File.AppendText(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
                    gvfs.WriteLine("Express")
                    gvfs.WriteLine("=============================")
                    For j = 0 To gvview.Count - 1
                        If gvview.Item(j)("Programm") = "Express" Then
                            gvfs.WriteLine(Replace(gvview.Item(j)("Link"), "http://", "https://", 1, -1, CompareMethod.Text))
                        End If
                    Next

                    gvfs.WriteLine("")
                    gvfs.Close()

                End If


                ' Each block maps a grid name to a different Programm key in gvview. For example,
                ' " dental Vision" rows select "Dentvis" entries.
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental Vision" And DGV_Installed.Item(DGV_Installed.Columns("available_version").Index, i).Value <> "aktuell     " Then
                    gvfs = IO.File.AppendText(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
                    gvfs.WriteLine("dental Vision")
                    gvfs.WriteLine("=============================")
                    For j = 0 To gvview.Count - 1
                        If gvview.Item(j)("Programm") = "Dentvis" Then
                            gvfs.WriteLine(Replace(gvview.Item(j)("Link"), "http://", "https://", 1, -1, CompareMethod.Text))
                        End If
                    Next

                    gvfs.WriteLine("")
                    gvfs.Close()

                End If

                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " eArchiv" And DGV_Installed.Item(DGV_Installed.Columns("available_version").Index, i).Value <> "aktuell     " Then
                    gvfs = IO.File.AppendText(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
                    gvfs.WriteLine("eArchiv")
                    gvfs.WriteLine("=============================")
                    For j = 0 To gvview.Count - 1
                        If gvview.Item(j)("Programm") = "eArchiv" Then
                            gvfs.WriteLine(Replace(gvview.Item(j)("Link"), "http://", "https://", 1, -1, CompareMethod.Text))
                        End If
                    Next


                    gvfs.WriteLine("")
                    gvfs.Close()

                End If

                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Timer" And DGV_Installed.Item(DGV_Installed.Columns("available_version").Index, i).Value <> "aktuell     " Then
                    gvfs = IO.File.AppendText(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
                    gvfs.WriteLine("express Timer")
                    gvfs.WriteLine("=============================")
                    For j = 0 To gvview.Count - 1
                        If gvview.Item(j)("Programm") = "Timer" Then
                            gvfs.WriteLine(Replace(gvview.Item(j)("Link"), "http://", "https://", 1, -1, CompareMethod.Text))
                        End If
                    Next

                    gvfs.WriteLine("")
                    gvfs.Close()

                End If

                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Organizer" And DGV_Installed.Item(DGV_Installed.Columns("available_version").Index, i).Value <> "aktuell     " Then
                    gvfs = IO.File.AppendText(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
                    gvfs.WriteLine("express Organizer")
                    gvfs.WriteLine("=============================")
                    For j = 0 To gvview.Count - 1
                        If gvview.Item(j)("Programm") = "Organizer" Then
                            gvfs.WriteLine(Replace(gvview.Item(j)("Link"), "http://", "https://", 1, -1, CompareMethod.Text))
                        End If
                    Next

                    gvfs.WriteLine("")
                    gvfs.Close()

                End If

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return
        End Try

        Try
            ' If no row needed an update, no section was written and the file does not exist, so
            ' nothing is opened.
            If IO.File.Exists(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt") = True Then
                ' Starting a file path hands the file to the shell, which opens it with the
                ' program associated with .txt.
                System.Diagnostics.Process.Start(gvDL_Verz & "\Links der verfügbaren Programmupdates.txt")
            End If
        Catch ex As Exception
            MessageBox.Show("Die Datei '" & gvDL_Verz & "\Links der verfügbaren Programmupdates.txt' konnte nicht gelöscht werden.", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the worker thread. The opacity change is sent to the UI thread through Invoke, while
    ''' ShowDialog blocks this worker thread until lWait is closed.
    ''' </summary>
    Private Sub worker_wait_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles worker_wait.DoWork
        Invoke(New MethodInvoker(Sub() Me.Opacity = 0.75))
        ' Stores the form's centre in shared fields before the dialog opens. For example, X = 200
        ' and Width = 400 give XLocationActual = 400.
        XLocationActual = CInt(Location.X + Me.Width / 2)
        YLocationActual = CInt(Location.Y + Me.Height / 2)
        lWait.ShowDialog()
    End Sub

    Private Sub worker_wait_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles worker_wait.Disposed
        ' Closing the wait dialog here also restores full opacity, which was lowered while the
        ' dialog was up.
        ' Das Wartefenster gehört dem Thread des Workers, der es zeigt: dort schließt es sich.
        If lWait.InvokeRequired Then
            lWait.Invoke(New MethodInvoker(AddressOf lWait.Close))
        Else
            Me.lWait.Close()
        End If
        Me.Opacity = 1
    End Sub


    ''' <summary>
    ''' Asks for a single URL and reports whether IsURLAvail finds the file there.
    ''' </summary>
    Private Sub CheckInternetFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckInternetFileToolStripMenuItem.Click
        Dim Link As Object
        Link = InputBox("Bitte den Link der zu prüfenden Internetdatei eingeben", "Eingabe Link", "")
        ' InputBox returns an empty string when the user cancels or enters nothing, and both cases
        ' end the handler here.
        If Link = "" Then Exit Sub

        ' The link must be an absolute URL. WebRequest.Create throws for malformed input, and the
        ' cast fails for schemes other than http and https; IsURLAvail then reports the file as missing.
        Try
            Dim Request As HttpWebRequest = CType(WebRequest.Create(Link), HttpWebRequest)
            Request.Timeout = 60000
        Catch ex As Exception
        End Try


        ' Only the result of IsURLAvail decides which message box appears.
        If IsURLAvail(Link) = False Then
            MessageBox.Show("Die Datei ist nicht vorhanden!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            MessageBox.Show("Die Datei ist vorhanden...", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub DownloadInternetFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownloadInternetFileToolStripMenuItem.Click
        ' Cancellation support must be set before the worker starts. A second click while the
        ' worker is still busy does nothing.
        If TestDownloadWorker.IsBusy Then Exit Sub
        TestDownloadWorker.WorkerSupportsCancellation = True
        TestDownloadWorker.RunWorkerAsync()
        ' The progress bar is shown as soon as the worker has been started. This handler does not
        ' hide it again.
        ToolStripProgressBar.Visible = True

    End Sub

End Class
