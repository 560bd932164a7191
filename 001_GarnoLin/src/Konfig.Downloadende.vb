Imports System.IO
Imports System.IO.Directory
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Timers
Imports System.Management
Imports System.Security.Permissions
Imports Microsoft.Win32.TaskScheduler
Imports System.Threading
Imports Windows7.DesktopIntegration.WindowsForms


Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when the background download worker finishes. It first resets the download state and
    ''' the controls. Then it reacts to one of three outcomes: success, download errors, or a
    ''' self-update. A cancelled download is handled further down, separately. After that it re-arms
    ''' the check timers and refreshes the grid. The self-update branch closes the form and skips
    ''' every step that follows it.
    ''' </summary>
    Private Sub worker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles worker.RunWorkerCompleted
        Dim z As Integer
        ' The byte counters that refreshGUI reads are zeroed here, together with url and des, so
        ' the next download starts its progress from nothing.
        timer.Stop()
        url = ""
        des = ""
        readBytes = 0
        curBytes = 0
        totBytes = 0
        ' The progress items in the status strip are hidden, and the settings controls are enabled
        ' again.
        ToolStrip_btn_cancel.Visible = False
        ToolStrip_lbl_download.Visible = False
        ToolStrip_lbl_Download_File.Visible = False
        ToolStripProgressBar.Visible = False
        txt_std_check.Enabled = True
        Chk_timer.Enabled = True
        chk_start_logon.Enabled = True
        cmd_save_settings.Enabled = True
        cmd_exit.Enabled = True
        Panel_Main.Enabled = True
        ' LinkColor belongs to the column, so each row only sets the same colours again. The
        ' open_folder and install columns turn blue if at least one row has a non-empty value.
        ' Otherwise they keep their current colour.
        For z = 0 To DGV_Installed.Rows.Count - 1
            With DirectCast((DGV_Installed.Columns("Check")), DataGridViewLinkColumn)
                .LinkColor = Color.Blue
                .VisitedLinkColor = Color.Blue
                .ActiveLinkColor = Color.Blue
            End With
            With DirectCast((DGV_Installed.Columns("open_folder")), DataGridViewLinkColumn)
                If DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value <> "" Then
                    .LinkColor = Color.Blue
                    .VisitedLinkColor = Color.Blue
                    .ActiveLinkColor = Color.Blue
                End If
            End With
            With DirectCast((DGV_Installed.Columns("install")), DataGridViewLinkColumn)
                If DGV_Installed.Item(DGV_Installed.Columns("install").Index, z).Value <> "" Then
                    .LinkColor = Color.Blue
                    .VisitedLinkColor = Color.Blue
                    .ActiveLinkColor = Color.Blue
                End If
            End With
        Next

        ' Konfig_FormClosing only lets the form close while this flag is True. Setting it here
        ' allows closing again now that the download is over.
        gvCloseAllowed = True
        ' This tray text is set on every completion. During the download, refreshGUI had replaced
        ' it with the percentage.
        icon_app_tray.Text = "Nordwerk Download Manager: Programmupdate verfügbar"

        ' A row gets a folder link only when its product's subfolder exists and holds at least one
        ' file in some subfolder. Other rows keep their previous link text. Only the Express row
        ' gets the wording that mentions circulars.
        For z = 0 To DGV_Installed.Rows.Count - 1
            If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " dental/ortho Express" And System.IO.Directory.Exists(gvDL_Verz & "\Express") Then
                If (My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Express", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0) Then DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value = "Updates- & Rundschreiben-Ordner öffnen"
            End If
            If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " dental Vision" And System.IO.Directory.Exists(gvDL_Verz & "\Dentvis") Then
                If (My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Dentvis", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0) Then DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value = "Updates-Ordner öffnen"
            End If
            If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " eArchiv" And System.IO.Directory.Exists(gvDL_Verz & "\eArchiv") Then
                If (My.Computer.FileSystem.GetFiles(gvDL_Verz & "\eArchiv", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0) Then DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value = "Updates-Ordner öffnen"
            End If
            If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " express Timer" And System.IO.Directory.Exists(gvDL_Verz & "\Timer") Then
                If (My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Timer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0) Then DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value = "Updates-Ordner öffnen"
            End If
            If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " express Organizer" And System.IO.Directory.Exists(gvDL_Verz & "\Organizer") Then
                If (My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Organizer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0) Then DGV_Installed.Item(DGV_Installed.Columns("open_folder").Index, z).Value = "Updates-Ordner öffnen"
            End If
        Next

        'Neue SumatraPDF-Einstellungsdatei schreiben, um Fehlermeldung beim öffnen des ersten Anschreibens zu vermeiden
        Try
            ' The viewer settings are refreshed in the same way as in the PDF menu handlers. Both
            ' steps ignore failures, so the letters still open.
            System.IO.Directory.CreateDirectory(Environ("APPDATA") & "\SumatraPDF")
        Catch ex As Exception
        End Try
        Try
            File.WriteAllText(Environ("APPDATA") & "\SumatraPDF\SumatraPDF-settings.txt", My.Resources.SumatraPDF_settings)
        Catch ex As Exception
        End Try

        ' One start-info object serves every letter that is opened; only its Arguments change.
        Dim p As New System.Diagnostics.ProcessStartInfo()
        p.FileName = Application.StartupPath & "\SumatraPDF.exe"
        ' The success branch needs all three conditions: no self-update, no cancel, and zero
        ' errors. For example, gvDownloadErrorCounter = 2 falls through to the error branch. A
        ' cancelled download matches neither branch.
        If gvDo_Selfupdate = False And gvDownload_canceled = False And gvDownloadErrorCounter = 0 Then
            Dim Anschreiben_Dateien As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
            ' The search covers the whole download tree. It therefore finds every PDF whose name
            ' contains Anschreiben, not only the ones from this run.
            Anschreiben_Dateien = My.Computer.FileSystem.GetFiles(gvDL_Verz, FileIO.SearchOption.SearchAllSubDirectories, "*Anschreiben*.pdf")
            If Anschreiben_Dateien.Count = 0 Then 'Kein Anschreiben vorhanden
                MessageBox.Show("Alle Updates sind heruntergeladen.", "Updates heruntergeladen", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf Anschreiben_Dateien.Count = 1 Then 'Ein Anschreiben vorhanden
                ' When only the letters were downloaded, the message is skipped, but the letters
                ' are still opened.
                If gvDonwloadOnlyAnschreiben = False Then MessageBox.Show("Alle Updates sind heruntergeladen." & vbCr & "Es wird nun das Anschreiben (PDF-Datei) geöffnet." & vbCr & vbCr & "Bitte lesen Sie dieses aufmerksam durch, bevor Sie die Updates installieren!", "Updates heruntergeladen", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The folder is listed again, and each letter is started in its own viewer
                ' process, with Pause(2) between the launches.
                For Each file As String In My.Computer.FileSystem.GetFiles(gvDL_Verz, FileIO.SearchOption.SearchAllSubDirectories, "*Anschreiben*.pdf")
                    ' The quotes keep a path that contains spaces together as one argument.
                    p.Arguments = """" & file & """"
                    System.Diagnostics.Process.Start(p)
                    Pause(2)
                Next
            ElseIf Anschreiben_Dateien.Count > 1 Then 'Mehrere Anschreiben vorhanden
                If gvDonwloadOnlyAnschreiben = False Then MessageBox.Show("Alle Updates sind heruntergeladen." & vbCr & "Es werden nun die Anschreiben (PDF-Datei) geöffnet." & vbCr & vbCr & "Bitte lesen Sie diese aufmerksam durch, bevor Sie die Updates installieren!", "Updates heruntergeladen", MessageBoxButtons.OK, MessageBoxIcon.Information)
                For Each file As String In My.Computer.FileSystem.GetFiles(gvDL_Verz, FileIO.SearchOption.SearchAllSubDirectories, "*Anschreiben*.pdf")
                    p.Arguments = """" & file & """"
                    System.Diagnostics.Process.Start(p)
                    Pause(2)
                Next
            End If

            'Log in MySQL schreiben, Downloadzähler
            If gvUseSSL = True Then
                ' This reports the finished download to the server with status=Ende and full=X.
                ' The timestamp parts are not zero-padded, so 09:05:07 is sent as 9:5:7. The
                ' return value is ignored, so a "Verbindungsfehler" result changes nothing here.
                MySQL_Zugriff("https://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&full=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            Else
                MySQL_Zugriff("http://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&full=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            End If
        ElseIf gvDo_Selfupdate = False And gvDownload_canceled = False And gvDownloadErrorCounter > 0 Then 'Wenn ein Download fehlgeschlagen ist
            If gvDownloadErrorCounter = 1 Then
                ' With exactly one error the singular wording is used. Otherwise the count goes
                ' into the text, for example "3 Fehler".
                MessageBox.Show("Beim Herunterladen ist ein Fehler aufgetreten!" & vbCr & vbCr & "Eventuell ist ein Programmupdate kurzfristig zurückgezogen worden. Es wird deshalb jetzt noch einmal auf neue Updates geprüft." & vbCr & vbCr & "Bereits heruntergeladene Updates bleiben erhalten und können installiert werden.", "Fehler beim Herunterladen", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Beim Herunterladen sind " & gvDownloadErrorCounter & " Fehler aufgetreten!" & vbCr & vbCr & "Eventuell ist ein Programmupdate kurzfristig zurückgezogen worden. Es wird deshalb jetzt noch einmal auf neue Updates geprüft." & vbCr & vbCr & "Bereits heruntergeladene Updates bleiben erhalten und können installiert werden.", "Fehler beim Herunterladen", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ' The check for updates runs again, with Nothing as the event args. This happens
            ' before the error report (error=X) is posted.
            cmd_check_Click_1(sender, Nothing)
            'Log in MySQL schreiben, Downloadzähler
            If gvUseSSL = True Then
                MySQL_Zugriff("https://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&error=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            Else
                MySQL_Zugriff("http://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&error=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            End If
        End If

        ' Self-update path. The bundled unzip tool is written into the Windows system folder, and
        ' the steps are logged. Then a batch file in TEMP is built to replace the program files
        ' after this process has ended.
        If gvDo_Selfupdate = True Then
            'Unzip auf Platte legen für Selfupdate
            File.WriteAllBytes(Environ("windir") + "\system32\Unzip.exe", My.Resources.unzip)
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   worker_RunWorkerCompleted: Update wurde heruntergeladen...")
            gvfs.WriteLine(Now & "   worker_RunWorkerCompleted: Batchdatei wird erstellt")
            gvfs.Close()

            '==========Batchdatei erstellen zum Datei von temp lokal kopieren==========
            gvfs = File.CreateText(Environ("TEMP") & "\GarnoLinUpdater.bat")
            gvfs.WriteLine("@echo off")
            gvfs.WriteLine("echo Nordwerk Download Manager wird nun gleich auf die neue Version gebracht...")
            gvfs.WriteLine("echo Bitte diesen Vorgang NICHT unterbrechen !!!")
            ' The batch waits 10 seconds and then force-kills GarnoLin.exe by image name. The wait
            ' gives this process time to close on its own first.
            gvfs.WriteLine("timeout /T 10")
            gvfs.WriteLine("taskkill /IM ""GarnoLin.exe"" /F")
            gvfs.WriteLine("cls")

            gvfs.WriteLine("echo Laufende Prozesse wurden beendet, die neuen Dateien werden nun entpackt...")
            gvfs.WriteLine("echo Bitte diesen Vorgang NICHT unterbrechen !!!")
            gvfs.WriteLine("timeout /T 4")

            gvfs.WriteLine("c:")
            ' The working folder for running Unzip.exe follows gvOSBits. Any value other than "32"
            ' or "64" writes no cd line.
            If gvOSBits = "32" Then
                gvfs.WriteLine("cd C:\Windows\system32")
            ElseIf gvOSBits = "64" Then
                gvfs.WriteLine("cd C:\Windows\SysWOW64")
            End If
            ' -o overwrites the existing files, and -d extracts the downloaded archive into the
            ' program's startup folder.
            gvfs.WriteLine("Unzip.exe -o """ & gvDL_local_File_selfupdate & """ -d """ & Application.StartupPath & """")
            ' A minimized window restarts the new instance with the current command line, taken
            ' from Command(). Otherwise it starts without arguments. The empty "" is the start
            ' command's window title, so the quoted path is taken as the program.
            If Me.WindowState = FormWindowState.Minimized Then
                gvfs.WriteLine("start """" """ & Application.StartupPath & "\GarnoLin.exe"" " & Command())
            Else
                gvfs.WriteLine("start """" """ & Application.StartupPath & "\GarnoLin.exe""")
            End If
            gvfs.WriteLine("rem Pause")
            gvfs.Close()
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   worker_RunWorkerCompleted: Batchdatei wurde erstellt")
            gvfs.WriteLine(Now & "   worker_RunWorkerCompleted: Batchdatei wird gestartet")
            gvfs.Close()

            ' The waiting worker is stopped and its Disposed handler is called directly. The loop
            ' then pumps messages until the worker is no longer busy, so its dialog can end before
            ' this form closes.
            If worker_wait.IsBusy Then
                worker_wait.CancelAsync()
                worker_wait.Dispose()
                ' Mono löst bei einem BackgroundWorker kein Disposed aus. Bis der Thread des Wartefensters
                ' den modalen Dialog beendet hat, sperrt er dieses Fenster, und es schließt sich nicht.
                worker_wait_Disposed(worker_wait, EventArgs.Empty)
                Do While worker_wait.IsBusy
                    Application.DoEvents()
                Loop
            End If
            ' The batch runs on its own thread through Start_SelfUpdate, so this UI thread can go
            ' on to close.
            Dim bthread As New System.Threading.Thread(AddressOf Start_SelfUpdate)
            bthread.Start()
            ' The flag is set before Close, so FormClosing saves the settings and cleans up
            ' instead of cancelling. Exit Sub skips the timer, cleanup and grid steps below.
            gvCloseAllowed = True
            Me.Close()
            Exit Sub
        End If

        ' The interval is the hours box times 3,600,000 ms. For example, "4" gives 14,400,000 ms,
        ' and gvNextCheckIn starts at 14,400 s, which Timer_next_check_Tick counts down.
        If Chk_timer.Checked = True Then
            Timer_auto_check.Enabled = True
            Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000 'Std * 60 Minuten * 60 sekunden * 1000 (für ms)
            Timer_next_check.Enabled = True
            lbl_next_check.Visible = True
            gvNextCheckIn = CDbl(txt_std_check.Text) * 3600
        End If
        ' With the box unchecked, both timers stop and the countdown label is hidden.
        If Chk_timer.Checked = False Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If

        ' After a cancel, the partial file is deleted again every 50 ms until it no longer exists.
        ' Failed deletes are swallowed, and the log line is written only after a successful
        ' delete. The loop holds this thread until the file is gone.
        If gvDownload_canceled = True Then 'Bei Downloadabbruch ein angefangenes Update löschen, bis es gar nicht mehr vorhanden ist. Abbruch kann zwischenzeitlich vermieden werden.
            Do Until System.IO.File.Exists(gvlast_downloaded_file) = False
                Try
                    Thread.Sleep(50)
                    File.Delete(gvlast_downloaded_file)
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   worker_RunWorkerCompleted: Datei '" & gvlast_downloaded_file & "' wurde gelöscht, da Downloadvorgang abgebrochen wurde")
                    gvfs.Close()
                Catch ex As Exception
                End Try
            Loop

            'Log in MySQL schreiben, Downloadzähler
            If gvUseSSL = True Then
                ' The cancel is reported to the server with cancel=X, using the same payload
                ' layout as the success and error reports.
                MySQL_Zugriff("https://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&cancel=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            Else
                MySQL_Zugriff("http://updates.example/Insert_Delete_DownloadDate_Updates.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt) & "&updateart=Programm" & "&status=Ende" & "&cancel=X" & "&dltime=" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second)
            End If

        End If
        ' The counter is reset before the Check_inst_files calls. The install column is shown only
        ' if the counter is above zero afterwards. If the download folder is missing, the column's
        ' visibility is left as it was.
        gvZähler_found_inst_files = 0
        If System.IO.Directory.Exists(gvDL_Verz) Then
            For z = 0 To DGV_Installed.Rows.Count - 1 Step 1
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " dental/ortho Express" And System.IO.Directory.Exists(gvDL_Verz & "\Express") Then
                    Check_inst_files("Express", z, "check")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " dental Vision" And System.IO.Directory.Exists(gvDL_Verz & "\Dentvis") Then
                    Check_inst_files("Dentvis", z, "check")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " eArchiv" And System.IO.Directory.Exists(gvDL_Verz & "\eArchiv") Then
                    Check_inst_files("eArchiv", z, "check")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " express Timer" And System.IO.Directory.Exists(gvDL_Verz & "\Timer") Then
                    Check_inst_files("Timer", z, "check")
                End If
                If DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, z).Value = " express Organizer" And System.IO.Directory.Exists(gvDL_Verz & "\Organizer") Then
                    Check_inst_files("Organizer", z, "check")
                End If
            Next
            If gvZähler_found_inst_files > 0 Then
                DGV_Installed.Columns("install").Visible = True
            Else
                DGV_Installed.Columns("install").Visible = False
            End If
        End If

        ' Every row's Download cell is checked again, so the next run starts with every program
        ' selected.
        For z = 0 To DGV_Installed.Rows.Count - 1 Step 1
            DGV_Installed(DGV_Installed.Columns("Download").Index, z).Value = True
        Next

        ' These flags are cleared last, after every step that reads them above.
        gvDonwloadOnlyAnschreiben = False
        gvDownload_active = False
    End Sub

    ''' <summary>
    ''' Runs on the thread started in the self-update branch and hands the batch path to
    ''' SyncShellCMD.
    ''' </summary>
    Public Sub Start_SelfUpdate()
        SyncShellCMD(Environ("TEMP") & "\GarnoLinUpdater.bat")
    End Sub

    ''' <summary>
    ''' Shows the download progress from totBytes and curBytes in the progress bar, the status label
    ''' and the tray text. It always returns Nothing.
    ''' </summary>
    Private Function refreshGUI() As Object
        ' Maximum is set before Value, so a larger new value is not checked against the old
        ' maximum.
        ToolStripProgressBar.Maximum = CInt(totBytes)
        ToolStripProgressBar.Value = CInt(curBytes)
        ' A failure to show progress on the taskbar is ignored, so the status strip still updates.
        Try
            ToolStripProgressBar.SetTaskbarProgress()
        Catch ex As Exception
        End Try
        ' Divides by 1,048,576 (1024 × 1024) to get MB. For example, curBytes 5,242,880 and
        ' totBytes 10,485,760 show as 5.0 / 10.0 MB, formatted for the current culture.
        ToolStrip_lbl_download.Text = FormatNumber(curBytes / 1048576, 1) & " / " & FormatNumber(totBytes / 1048576, 1) & " MB  @ " & speed & " KB/s"
        ' The /1024 on both sides cancels out, so the percentage is curBytes/totBytes × 100. For
        ' the example above, that is 50 %.
        icon_app_tray.Text = "Download " & gvakt_DL_IconTray & ": " & FormatNumber((curBytes / 1024) / (totBytes / 1024) * 100, 0) & " %"
        Return Nothing
    End Function

End Class
