' Starts and cancels the form's two background download runs and manages the periodic check timer.
' cmd_Download_Click and cmd_Download_cfsetups follow one pattern: they halt the automatic timers,
' lock the settings controls and grid links, post a Start status to the server, and then hand the
' work to worker or worker_cfsetups. cmd_cancel_dl_Click reverses that lock. It uses
' gvDownload_cfsetups_active and gvDownload_active to decide which worker, streams and request to
' tear down, then relabels the folder links from what is on disk. gvCloseAllowed is set False when
' a run starts and is set True again by a confirmed cancel. Chk_timer arms Timer_auto_check, and
' each of its ticks calls cmd_check_Click_1.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Net
Imports Windows7.DesktopIntegration
Imports Windows7.DesktopIntegration.WindowsForms
Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    Private Sub Postgreserver_Click(sender As Object, e As EventArgs) Handles Postgreserver.Click
        ' Clears the prompt text on click so the user can type a server name without deleting the
        ' prompt first; any other text is left untouched.
        If Postgreserver.Text = "Bitte den Postgre-Server angeben" Then
            Postgreserver.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' The flow is: pause auto-check, ask for confirmation (skipped during self-update), prepare
    ''' the target folders, lock the UI, clear old files, report Start, then run worker. Answering
    ''' No returns before anything is locked.
    ''' </summary>
    Public Sub cmd_Download_Click(sender As Object, e As EventArgs)
        ' The automatic timers are paused so a tick cannot start a second check while this run is
        ' being set up; they are re-armed on the No path below when Chk_timer is checked.
        If Timer_auto_check.Enabled = True Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If

        ' gvDo_Selfupdate skips both the confirmation and the folder preparation, but execution
        ' still falls through to the UI lock and the worker start further down.
        If gvDo_Selfupdate = False Then
            Dim MsgX As String
            ' The dialog text depends on the mode: a cover-letter-only download is opened
            ' afterwards, while full updates are saved below gvCFServerroot.
            If gvDonwloadOnlyAnschreiben = True Then
                MsgX = MessageBox.Show("Das Anschreiben wird nun heruntergeladen und anschließend automatisch geöffnet." &
                                              Chr(13) & Chr(13) & "Fortfahren?", "Start Download?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            Else
                MsgX = MessageBox.Show("Die Updates werden nun heruntergeladen und im Ordner" & Chr(13) &
                                             Chr(13) & gvCFServerroot & "\### CF Programm Updates ###" &
                                              Chr(13) & Chr(13) & "gespeichert." & Chr(13) & Chr(13) & "Fortfahren?", "Start Download?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If

            ' Declining restores the timer state from Chk_timer and leaves without locking
            ' anything, so the form stays usable.
            If MsgX = DialogResult.No Then
                If Chk_timer.Checked = True Then
                    'Timer für autom. Download aktivieren
                    Timer_auto_check.Enabled = True
                    ' Hours are converted to milliseconds, so 2 hours gives 2 × 3,600,000 =
                    ' 7,200,000 ms. Both factors are Integer, so the hour count must be a whole
                    ' number of at most 596 to keep the product in range.
                    Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000

                    ' Timer_next_check and gvNextCheckIn drive the countdown label; with 2 hours,
                    ' gvNextCheckIn starts at 7200 seconds.
                    Timer_next_check.Enabled = True
                    lbl_next_check.Visible = True
                    'Sekunden bis zum nächsten check berechnen
                    gvNextCheckIn = CDbl(txt_std_check.Text) * 3600

                End If
                ' With the box unchecked, both timers stay off and the countdown label stays
                ' hidden; either branch ends the method here.
                If Chk_timer.Checked = False Then
                    Timer_auto_check.Enabled = False
                    Timer_next_check.Enabled = False
                    lbl_next_check.Visible = False
                    Exit Sub
                End If
                Exit Sub
            End If
        Else
            ' worker_wait is restarted and the notice shown only when the window is in normal
            ' state; a minimized or maximized window goes straight on to the download start.
            If WindowState = FormWindowState.Normal Then
                ' A running worker_wait is cancelled first, and the loop pumps messages until
                ' IsBusy clears, because RunWorkerAsync on a busy BackgroundWorker throws
                ' InvalidOperationException.
                If worker_wait.IsBusy = True Then
                    worker_wait.CancelAsync()
                    worker_wait.Dispose()
                    ' Wie in worker_RunWorkerCompleted: erst wenn das Wartefenster zu ist, endet der Worker und startet neu.
                    worker_wait_Disposed(worker_wait, EventArgs.Empty)
                    Do While worker_wait.IsBusy
                        Application.DoEvents()
                    Loop
                End If
                MsgBox("Es muss zuerst die neuste Version vom Download Manager heruntergeladen und installiert werden...", vbInformation, "Update verfügbar")
                ' Cancellation has to be enabled before any later CancelAsync on this worker, or
                ' the BackgroundWorker throws.
                worker_wait.WorkerSupportsCancellation = True
                worker_wait.RunWorkerAsync()
            End If
        End If
        ' Folder preparation runs only for a regular run, and the log brackets it with start and
        ' end lines. Each log write opens gvfs, writes and closes it, so the log file is not held
        ' open between writes.
        If gvDo_Selfupdate = False Then
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_Download_Click: Start Ordner auf Server anlegen")
            gvfs.Close()
            'Pfade checken und ggf anlegen
            'Pfad existiert noch nicht -> anlegen
            If Directory.Exists(gvDL_Verz) = False Then
                Call Ordner_erstellen(gvDL_Verz)
            End If
            ' A subfolder is created for each row whose Check cell reads "Herunterladen...", and
            ' only when it is missing. The Programmname values carry a leading space, so the match
            ' needs that exact text. The row tested first gets three folders, its root ahead of
            ' its two subfolders.
            For i = 0 To DGV_Installed.Rows.Count - 1 Step 1
                'Express Updates
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental/ortho Express" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Express") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Express")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental/ortho Express" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Express\Rundschreiben-KFO") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Express\Rundschreiben-KFO")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental/ortho Express" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Express\Rundschreiben-ZA") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Express\Rundschreiben-ZA")
                End If
                'Dentvis Updates
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental Vision" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Dentvis") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Dentvis")
                End If
                'eArchiv Updates
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " eArchiv" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\eArchiv") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\eArchiv")
                End If
                'Express Timer Updates
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Timer" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Timer") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Timer")
                End If
                'Express Organizer Updates
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Organizer" And DGV_Installed.Item(DGV_Installed.Columns("Check").Index, i).Value = "Herunterladen..." And Directory.Exists(gvDL_Verz & "\Organizer") = False Then
                    Call Ordner_erstellen(gvDL_Verz & "\Organizer")
                End If
            Next

            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_Download_Click: Ende Ordner auf Server anlegen")
            gvfs.Close()
        End If

        ' Locks every control that could change settings or exit the form, and shows the cancel
        ' button and progress items; cmd_cancel_dl_Click re-enables the same controls.
        txt_std_check.Enabled = False
        Chk_timer.Enabled = False
        chk_start_logon.Enabled = False
        cmd_save_settings.Enabled = False
        cmd_exit.Enabled = False
        ToolStrip_btn_cancel.Visible = True
        ToolStrip_lbl_download.Visible = True
        ToolStrip_lbl_Download_File.Visible = True
        ToolStripProgressBar.Visible = True

        ' gvCloseAllowed False marks a run in progress; the cancel path sets it True again after
        ' unlocking.
        gvCloseAllowed = False
        Panel_Main.Enabled = False
        'alle Links sperren


        For i = 0 To DGV_Installed.Rows.Count - 1 Step 1
            Dim check_head As DataGridViewLinkColumn = CType(DGV_Installed.Columns("Check"), DataGridViewLinkColumn)
            check_head.LinkColor = Color.Gray
            check_head.VisitedLinkColor = Color.Gray
            check_head.ActiveLinkColor = Color.Gray

            Dim Updates_folder As DataGridViewLinkColumn = CType(DGV_Installed.Columns("open_folder"), DataGridViewLinkColumn)
            If DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value <> "" Then

                Updates_folder.LinkColor = Color.Gray
                Updates_folder.VisitedLinkColor = Color.Gray
                Updates_folder.ActiveLinkColor = Color.Gray
            End If
            Dim actInstall As DataGridViewLinkColumn = CType(DGV_Installed.Columns("install"), DataGridViewLinkColumn)
            If DGV_Installed.Item(DGV_Installed.Columns("install").Index, i).Value <> "" Then
                actInstall.LinkColor = Color.Gray
                actInstall.VisitedLinkColor = Color.Gray
                actInstall.ActiveLinkColor = Color.Gray

            End If
        Next
        'Alte Downloaddateien löschen
        If gvDonwloadOnlyAnschreiben = False Then
            Call DownloadDateien_vor_neuem_Update_loeschen(gvDL_Verz)
        End If
        ' gvUseSSL selects https or http, and the payload is the same either way. dltime is built
        ' without zero padding, so hour 9, minute 5, second 3 is sent as "9:5:3". gvPraxis and
        ' gvOrt pass through UmlauteErsetzen before going into the body.
        If gvUseSSL = True Then
            Datenbankzugriff.MySQL_Zugriff("https://download.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=" & "Start" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        Else
            Datenbankzugriff.MySQL_Zugriff("http://download.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=" & "Start" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        End If
        ' Cancellation is enabled before the run because cmd_cancel_dl_Click calls
        ' worker.CancelAsync.
        worker.WorkerSupportsCancellation = True
        worker.RunWorkerAsync()
    End Sub

    ''' <summary>
    ''' Runs the setup packages: the same lock and Start report as cmd_Download_Click, but with no
    ''' confirmation, folder preparation or old-file cleanup. It is reported as updateart Setups and
    ''' runs on worker_cfsetups.
    ''' </summary>
    Public Sub cmd_Download_cfsetups(sender As Object, e As EventArgs)
        If Timer_auto_check.Enabled = True Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If
        txt_std_check.Enabled = False
        Chk_timer.Enabled = False
        chk_start_logon.Enabled = False
        cmd_save_settings.Enabled = False
        cmd_exit.Enabled = False
        ToolStrip_btn_cancel.Visible = True
        ToolStrip_lbl_download.Visible = True
        ToolStrip_lbl_Download_File.Visible = True
        ToolStripProgressBar.Visible = True

        gvCloseAllowed = False
        ' Stores the form position at start, then opens the notice window owned by this form; a
        ' minimized form shows no notice.
        XLocationStart = Me.Location.X
        YLocationStart = Me.Location.Y
        If Me.WindowState <> FormWindowState.Minimized Then
            gvHinweis_Download_cfsetups.Show(Me)
        End If
        Panel_Main.Enabled = False
        'alle Links sperren


        For i = 0 To DGV_Installed.Rows.Count - 1 Step 1
            Dim check_head As DataGridViewLinkColumn = CType(DGV_Installed.Columns("Check"), DataGridViewLinkColumn)
            check_head.LinkColor = Color.Gray
            check_head.VisitedLinkColor = Color.Gray
            check_head.ActiveLinkColor = Color.Gray

            Dim Updates_folder As DataGridViewLinkColumn = CType(DGV_Installed.Columns("open_folder"), DataGridViewLinkColumn)
            If DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value <> "" Then

                Updates_folder.LinkColor = Color.Gray
                Updates_folder.VisitedLinkColor = Color.Gray
                Updates_folder.ActiveLinkColor = Color.Gray
            End If
            Dim actInstall As DataGridViewLinkColumn = CType(DGV_Installed.Columns("install"), DataGridViewLinkColumn)
            If DGV_Installed.Item(DGV_Installed.Columns("install").Index, i).Value <> "" Then
                actInstall.LinkColor = Color.Gray
                actInstall.VisitedLinkColor = Color.Gray
                actInstall.ActiveLinkColor = Color.Gray

            End If
        Next
        ' Same Start report as the program run, except for updateart=Setups.
        If gvUseSSL = True Then
            Datenbankzugriff.MySQL_Zugriff("https://download.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups" & "&status=" & "Start" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        Else
            Datenbankzugriff.MySQL_Zugriff("http://download.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Setups" & "&status=" & "Start" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
        End If
        worker_cfsetups.WorkerSupportsCancellation = True
        worker_cfsetups.RunWorkerAsync()

    End Sub


    ''' <summary>
    ''' Answering No leaves everything running. On Yes, the setups run is checked first, so if both
    ''' active flags were set, only worker_cfsetups and its streams are torn down.
    ''' </summary>
    Public Sub cmd_cancel_dl_Click(sender As Object, e As EventArgs) Handles ToolStrip_btn_cancel.Click
        Dim MsgX As String
        MsgX = MessageBox.Show("Soll das Herunterladen abgebrochen werden?", "Abbruch?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If MsgX = DialogResult.Yes Then

            ' The canceled flag is set before CancelAsync. Then the progress bar and taskbar
            ' progress are reset, the timer stops, and the streams and HTTP request are closed.
            If gvDownload_cfsetups_active Then
                gvDownload_cfsetups_canceled = True
                worker_cfsetups.CancelAsync()
                worker_cfsetups.Dispose()
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   cmd_cancel_dl_Click: Download manuell abgebrochen")
                gvfs.Close()
                ToolStripProgressBar.Value = 0
                ' SetTaskbarProgress comes from the desktop integration library; any exception
                ' there is swallowed so the cancellation carries on.
                Try
                    ToolStripProgressBar.SetTaskbarProgress()
                Catch ex As Exception
                End Try

                timer.Stop()
                'close everything
                Try
                    fos_cfsetups.Close()
                    bis_cfsetups.Close()
                Catch
                End Try
                Try
                    request.Abort()
                    response.Close()
                Catch
                End Try

            ElseIf gvDownload_active Then
                gvDownload_canceled = True
                worker.CancelAsync()
                worker.Dispose()
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   cmd_cancel_dl_Click: Download manuell abgebrochen")
                gvfs.Close()
                ToolStripProgressBar.Value = 0
                Try
                    ToolStripProgressBar.SetTaskbarProgress()
                Catch ex As Exception
                End Try
                timer.Stop()
                'close everything
                Try
                    fos.Close()
                    bis.Close()
                Catch
                End Try
                Try
                    request.Abort()
                    response.Close()
                Catch
                End Try

            End If
            ' The byte counters are reset so the next run starts its progress from zero.
            readBytes = 0
            curBytes = 0
            totBytes = 0


            ' Unlocks what cmd_Download_Click and cmd_Download_cfsetups disabled.
            txt_std_check.Enabled = True
            Chk_timer.Enabled = True
            chk_start_logon.Enabled = True
            cmd_save_settings.Enabled = True
            cmd_exit.Enabled = True


            Panel_Main.Enabled = True

            ' Restores blue on the Check column and, when some row has an open_folder value, on
            ' that column too.
            For i = 0 To DGV_Installed.Rows.Count - 1 Step 1
                Dim check_head As DataGridViewLinkColumn = CType(DGV_Installed.Columns("Check"), DataGridViewLinkColumn)
                check_head.LinkColor = Color.Blue
                check_head.VisitedLinkColor = Color.Blue
                check_head.ActiveLinkColor = Color.Blue

                Dim Updates_folder As DataGridViewLinkColumn = CType(DGV_Installed.Columns("open_folder"), DataGridViewLinkColumn)
                If DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value <> "" Then

                    Updates_folder.LinkColor = Color.Blue
                    Updates_folder.VisitedLinkColor = Color.Blue
                    Updates_folder.ActiveLinkColor = Color.Blue
                End If

            Next

            ToolStrip_btn_cancel.Visible = False
            ToolStrip_lbl_download.Visible = False
            ToolStrip_lbl_Download_File.Visible = False
            ToolStripProgressBar.Visible = False

            ' Hides the setups notice window and sets the tray text to announce an available
            ' update.
            gvHinweis_Download_cfsetups.Visible = False
            icon_app_tray.Text = "CF Download Manager: Programmupdate verfügbar"
            ' Folder links are recomputed from disk. A row gets its open-folder label only when
            ' its folder exists and holds at least one file at any depth; empty or missing folders
            ' leave the cell unchanged. The row tested first gets a label naming both updates and
            ' circular letters.
            For i = 0 To DGV_Installed.Rows.Count - 1 Step 1
                'Express
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental/ortho Express" And Directory.Exists(gvDL_Verz & "\Express") Then
                    If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Express", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                        DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value = "Updates- & Rundschreiben-Ordner öffnen"
                    End If
                End If
                'Dentvis
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " dental Vision" And Directory.Exists(gvDL_Verz & "\Dentvis") Then
                    If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Dentvis", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                        DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value = "Updates-Ordner öffnen"
                    End If
                End If
                'Express Timer
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Timer" And Directory.Exists(gvDL_Verz & "\Timer") Then
                    If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Timer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                        DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value = "Updates-Ordner öffnen"
                    End If
                End If
                'Express Organizer
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, i).Value = " express Organizer" And Directory.Exists(gvDL_Verz & "\Organizer") Then
                    If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Organizer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                        DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, i).Value = "Updates-Ordner öffnen"
                    End If
                End If
            Next

            ' Closing is allowed again only after the grid labels are updated.
            gvCloseAllowed = True
        End If

    End Sub

    ''' <summary>
    ''' Each tick delegates to cmd_check_Click_1, so the periodic check shares that handler's path.
    ''' </summary>
    Private Sub Timer_auto_check_Tick(sender As Object, e As EventArgs) Handles Timer_auto_check.Tick
        cmd_check_Click_1(sender, e)
    End Sub

    ''' <summary>
    ''' Arms the timers the same way as the declined-download path in cmd_Download_Click: the hours
    ''' in txt_std_check set both the tick interval and the countdown start.
    ''' </summary>
    Private Sub Chk_timer_CheckedChanged(sender As Object, e As EventArgs) Handles Chk_timer.CheckedChanged
        If Chk_timer.Checked = True Then
            'Timer für autom. Download aktivieren
            Timer_auto_check.Enabled = True
            Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000

            Timer_next_check.Enabled = True
            lbl_next_check.Visible = True
            'Sekunden bis zum nächsten check berechnen
            gvNextCheckIn = CDbl(txt_std_check.Text) * 3600
        End If
        If Chk_timer.Checked = False Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If
    End Sub
End Class
