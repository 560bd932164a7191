Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports QuaroZo.Commons
Imports Microsoft.Win32.TaskScheduler
Imports Windows7.DesktopIntegration
Imports Windows7.DesktopIntegration.WindowsForms

Partial Public Class Konfig
    Inherits Form

    ''' <summary>
    ''' Runs on the worker thread and downloads each row of gvview_cfsetups from its PfadWeb URL to
    ''' PfadServer\Datei. It leaves request, response, the two streams and the byte counters in form
    ''' fields, which worker_cfsetups_Disposing closes later. RunWorkerCompleted then reads the
    ''' cancel flag, the error counter and the free-space flag set here.
    ''' </summary>
    Public Sub doWork_cfsetups(sender As Object, e As DoWorkEventArgs) Handles worker_cfsetups.DoWork
        timer = New Stopwatch()

        Dim [resume] As Boolean = False
        Dim downloadsize As Integer
        Dim spaceleft As Integer
        Dim sizeExistingFile As Integer
        Dim url As String = ""

        ' The run state is reset before the loop, because RunWorkerCompleted reports full, error
        ' or cancel only from these values.
        gvlast_downloaded_file = ""
        gvDownload_cfsetups_canceled = False
        gvDownload_cfsetups_active = True
        gvDownloadFailedLessFreeSpace = False
        gvDownloadErrorCounter = 0

        For i = 0 To gvview_cfsetups.Count - 1
            ' Cancellation is seen only here and before a retry, so a transfer already in its read
            ' loop runs to its end.
            If gvDownload_cfsetups_canceled Then
                Exit For
            End If
            url = gvview_cfsetups.Item(i).Item("PfadWeb")
            Try
                ' A row with no server path skips straight to the cleanup label. That cleanup
                ' touches the request and response left by an earlier row, and its errors are
                ' swallowed.
                If gvview_cfsetups.Item(i).Item("PfadServer") = "" Then
                    GoTo Speicher_freigeben
                End If
                If Not Directory.Exists(gvview_cfsetups.Item(i).Item("PfadServer")) Then
                    Ordner_erstellen(gvview_cfsetups.Item(i).Item("PfadServer"))
                End If
            Catch ex As Exception
                ' A folder that cannot be created is logged, and the row is skipped without adding
                ' to the error counter.
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Ordner '" & gvview_cfsetups.Item(i).Item("PfadServer") & "' anlegen fehlgeschlagen = " & ex.Message)
                gvfs.Close()
                GoTo Speicher_freigeben
            End Try

            gvaktueller_Download = gvview_cfsetups.Item(i).Item("Datei")

            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now() & "   doWork_cfsetups: Start Download " & gvaktueller_Download & " Version " & gvview_cfsetups.Item(i).Item("Version"))
            gvfs.Close()

' Retries jump back here with url unchanged, so once the https switch below has happened, retries
' use https.
NeuDownload_cfsetups:
            'Prüfung, ob die Internet-Datei existiert
            If Not IsURLAvail(url) Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Prüfung von '" & url & "' fehlgeschlagen -> Datei existiert nicht")
                gvfs.WriteLine(Now() & "   doWork_cfsetups: versuche jetzt HTTPS-Verbindung...")
                gvfs.Close()
                url = Replace(url, "http://", "https://", 1, -1, CompareMethod.Text)
                If Not IsURLAvail(url) Then
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   doWork_cfsetups: Download von '" & url & "' fehlgeschlagen -> Datei existiert nicht")
                    gvfs.Close()
                    gvDownloadErrorCounter += 1
                    GoTo Download_End_cfsetups
                End If
            End If
            'Zertifikatsprüfung
            ServicePointManager.ServerCertificateValidationCallback = Function(s, cert, chain, ssl) ssl = SslPolicyErrors.None
            ' The request is built only after an availability check passed; the timeout is 60
            ' seconds.
            request = WebRequest.Create(url)
            request.Timeout = 60000

            Try
                request.Proxy = Nothing
                ' curBytes is reset to 0 after each finished transfer and by RunWorkerCompleted,
                ' so the range starts above 0 only when an earlier transfer left through the
                ' exception path without that reset.
                request.AddRange(CInt(curBytes))

                response = request.GetResponse

                ' A server that ignores the range answers 200 with the whole body, so the offset
                ' is dropped and the file below is created anew instead of appended to.
                If response.StatusCode <> HttpStatusCode.PartialContent Then
                    curBytes = 0
                End If
                bis_cfsetups = response.GetResponseStream
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Download Fehler = " & ex.Message)
                gvfs.Close()
                gvDownloadErrorCounter += 1
                GoTo Download_End_cfsetups
            End Try

            '============================
            ' Freier Plattenplatz
            '============================
            downloadsize = response.ContentLength / 1024 / 1024
            ' The result is compared with megabyte values below, next to downloadsize and the
            ' existing file size.
            spaceleft = DriveSpace.gvGetFreeSpace(gvCFServerroot)
            If File.Exists(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei")) Then
                ' The existing size is rounded to whole megabytes. It counts as space that comes
                ' back, because the download replaces or extends this file.
                sizeExistingFile = My.Computer.FileSystem.GetFileInfo(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei")).Length / 1024 / 1024
                'Write Protection entfernen, falls der Download eines vorhandenen File gelingt
                If Not RemoveWriteProtection(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei")) Then
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   doWork_cfsetups: Schreibschutz der Datei '" & gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei") & "' konnte nicht entfernt werden. Die Datei wird nicht heruntergeladen.")
                    gvfs.Close()
                    gvDownloadErrorCounter += 1
                    GoTo Download_End_cfsetups
                End If
            Else
                sizeExistingFile = 0
            End If
            ' Example: existing 100 MB, download 500 MB, free 2400 MB gives 100 - 500 + 2400 =
            ' 2000, below 2048, so the file is skipped and flagged for the free-space dialog.
            If sizeExistingFile - downloadsize + spaceleft < 2048 Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: SizeExistingFile: " & sizeExistingFile & " - SizeDownload: " & downloadsize & " = FreeSpace: " & (sizeExistingFile - downloadsize + spaceleft))
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Schwellwert von 2048 MB unterschritten. Die Datei " & gvview_cfsetups.Item(i).Item("Datei") & " wird nicht heruntergeladen")
                gvfs.Close()
                gvDownloadFailedLessFreeSpace = True
                gvDownloadErrorCounter += 1
                GoTo Download_End_cfsetups
            End If
            '============================

            If curBytes > 0 Then
                ' On a partial response ContentLength is only the remaining part, so adding the
                ' bytes already on disk gives the full size used in the completeness check.
                fos_cfsetups = New FileStream(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei"), FileMode.Append, FileAccess.Write)
                totBytes = response.ContentLength + curBytes
            Else
                totBytes = response.ContentLength
                Try
                    ' FileMode.Create truncates any existing file, so a fresh download never
                    ' appends to old content.
                    fos_cfsetups = New FileStream(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei"), FileMode.Create, FileAccess.Write)
                Catch ex As Exception
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & ex.Message)
                    gvfs.Close()
                    If WindowState <> FormWindowState.Minimized Then
                        MessageBox.Show(ex.Message & vbCr & "Es wird versucht, das nächste Update herunterzuladen...", "A C H T U N G", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                    gvDownloadErrorCounter += 1
                    GoTo Download_End_cfsetups
                End Try
                ' Only newly created files are recorded here, and RunWorkerCompleted deletes this
                ' file when the run was canceled.
                gvlast_downloaded_file = gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei")
            End If

            ' The stopwatch measures windows of at least one second for the speed figure.
            timer.Start()
            Try
                Do
                    ' Read returns 0 at the end of the stream. The final zero-length write adds
                    ' nothing, and the loop condition then ends the transfer.
                    readBytes = bis_cfsetups.Read(buffer, 0, buffer.Length)
                    fos_cfsetups.Write(buffer, 0, readBytes)
                    curBytes += readBytes
                    loaded += readBytes
                    If timer.ElapsedMilliseconds >= 1000 Then
                        speed = 0
                        ' speed is kilobytes in the last window: 2,048,000 bytes in one second
                        ' gives 2000.00.
                        speed = FormatNumber(loaded / 1024, 2)
                        loaded = 0
                        timer.Reset()
                        timer.Start()
                    End If

                    ' Fenster und Symbol ändern sich im Thread des Formulars: das verborgene lblProgress hat unter Mono
                    ' kein Fenster, sein Invoke lief daher in diesem Thread, neben dem Zeichnen des Formulars.
                    Invoke(New MethodInvoker(Sub()
                                                 ' This runs once per buffer read, so how often the
                                                 ' display updates follows the buffer size.
                                                 refreshGUI()
                                                 ToolStrip_lbl_Download_File.Text = "Heruntergeladen wird: " & gvaktueller_Download
                                             End Sub))
                    ' The tray code can read the current file name from this field.
                    gvakt_DL_IconTray = gvaktueller_Download
                Loop While readBytes <> 0

                fos_cfsetups.Close()
                bis_cfsetups.Close()

                'Prüfung, ob Datei vollständig heruntergeladen wurde
                If FileLen(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei")) < totBytes - 2048 Then
                    ' A file counts as complete when it is at most 2048 bytes short of totBytes.
                    ' When minimized, the retry happens without asking; otherwise the user
                    ' decides.
                    If WindowState = FormWindowState.Minimized Then
                        gvfs = File.AppendText(gvLogDateiname)
                        'nicht vollständige Dateien automatisch wiederholen
                        gvfs.WriteLine(Now() & "   doWork_cfsetups: Download '" & gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei") & "' nicht vollständig, wird wiederholt...: (" & (totBytes - FileLen(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei"))) & " Bytes Differenz)")
                        gvfs.Close()
                        [resume] = True
                    Else
                        ' The dialog blocks this worker thread until the user answers.
                        If MessageBox.Show("Die Datei '" & gvaktueller_Download & "' ist nicht vollständig heruntergeladen worden. Soll es erneut versucht werden?", "Datei erneut herunterladen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   doWork_cfsetups: Download '" & gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei") & "' nicht vollständig, wird wiederholt...: (" & (totBytes - FileLen(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei"))) & " Bytes Differenz)")
                            gvfs.Close()
                            [resume] = True
                        Else
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   doWork_cfsetups: Download '" & gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei") & "' nicht vollständig, wird nicht wiederholt...")
                            gvfs.Close()
                            [resume] = False
                        End If
                    End If
                Else
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   doWork_cfsetups: Download '" & gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei") & "' ist innerhalb des Toleranzbereichs von 2048 Bytes (" & (totBytes - FileLen(gvview_cfsetups.Item(i).Item("PfadServer") & "\" & gvview_cfsetups.Item(i).Item("Datei"))) & " Bytes Differenz)")
                    gvfs.Close()
                    [resume] = False
                End If

                ' The progress bar is reset on the form's thread, and a failure to reset the
                ' taskbar progress is ignored.
                Invoke(New MethodInvoker(Sub() ToolStripProgressBar.Value = 0))
                Try
                    ToolStripProgressBar.SetTaskbarProgress()
                Catch ex1 As Exception
                End Try

                timer.Stop()

                ' Zeroing the counters makes the next row, or a retry of this one, request from
                ' offset 0 and recreate the file.
                readBytes = 0
                curBytes = 0
                totBytes = 0

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Ende Download " & gvaktueller_Download)
                gvfs.Close()
            Catch ex As Exception
                ' On this path the counters keep their values and [resume] keeps whatever the last
                ' completed check set. The file stream is handed to Datei_freigeben.
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   doWork_cfsetups: Abbruch bei Download =" & ex.Message)
                gvfs.Close()
                gvDownloadErrorCounter += 1
                Datei_freigeben(fos_cfsetups)
            End Try

            ' A retry goes back through the availability check and the free-space check before
            ' reading again.
            If [resume] And Not gvDownload_cfsetups_canceled Then
                GoTo NeuDownload_cfsetups
            End If
' Both labels mark the same point, so every skip path ends in the cleanup below.
Download_End_cfsetups:
Speicher_freigeben:

            'Speicher freigeben
            Try
                ' Abort and Close run in one Try, so a missing response from a skipped row only
                ' ends the cleanup quietly.
                request.Abort()
                response.Close()
            Catch ex As Exception
            End Try
        Next
        ' Disposing the worker raises Disposed, which runs worker_cfsetups_Disposing to close what
        ' the last row left open.
        worker_cfsetups.CancelAsync()
        worker_cfsetups.Dispose()
    End Sub

    ''' <summary>
    ''' The streams and the web objects are closed in separate Try blocks, so a failure with the
    ''' streams does not keep request and response open.
    ''' </summary>
    Private Sub worker_cfsetups_Disposing(sender As Object, e As EventArgs) Handles worker_cfsetups.Disposed
        'Speicher freigeben
        Try
            ' If the file stream fails to close, the response stream in the same Try is left
            ' unclosed.
            fos_cfsetups.Close()
            bis_cfsetups.Close()
        Catch ex As Exception
        End Try

        Try
            request.Abort()
            response.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
