Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

    ''' <summary>
    ''' Runs when the hours box loses focus. It first forces the value into the range 3 to 10, then
    ''' arms or disarms the automatic check. For example, "abc" becomes 3, "1" becomes 3 and "12"
    ''' becomes 10. With the checkbox set, an entry of 5 gives an interval of 18,000,000 ms and a
    ''' countdown of 18,000 s.
    ''' </summary>
    Private Sub txt_std_check_LostFocus(sender As Object, e As EventArgs) Handles txt_std_check.LostFocus
        Dim gvtxt_akt_check_min As Integer = 3
        Dim gvtxt_akt_check_max As Integer = 10


        ' Non-numeric text is replaced before any CDbl call, so the two comparisons below cannot
        ' throw on bad input. The Integer is written into Text through implicit conversion.
        If Not IsNumeric(txt_std_check.Text) Then txt_std_check.Text = gvtxt_akt_check_min
        If CDbl(txt_std_check.Text) < gvtxt_akt_check_min Then txt_std_check.Text = gvtxt_akt_check_min
        If CDbl(txt_std_check.Text) > gvtxt_akt_check_max Then txt_std_check.Text = gvtxt_akt_check_max

        If Chk_timer.Checked = True Then
            Timer_auto_check.Enabled = True
            ' The Interval is in milliseconds, so hours are multiplied by 3,600,000. The clamped
            ' maximum of 10 h gives 36,000,000, which fits in an Integer.
            Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000
            Timer_next_check.Enabled = True
            lbl_next_check.Visible = True
            ' gvNextCheckIn holds the same span as the timer interval, but in seconds rather than
            ' milliseconds.
            gvNextCheckIn = CDbl(txt_std_check.Text) * 3600
        End If

        ' When unchecked, both timers stop and the label is hidden. gvNextCheckIn keeps its last
        ' value.
        If Chk_timer.Checked = False Then
            Timer_auto_check.Enabled = False
            Timer_next_check.Enabled = False
            lbl_next_check.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' A new ToolTip object is built on every hover. Its text repeats the 3 to 10 hour range that
    ''' the LostFocus handler enforces.
    ''' </summary>
    Private Sub txt_std_check_MouseHover(sender As Object, e As EventArgs) Handles txt_std_check.MouseHover
        'showing ToolTip
        Dim tooltip As New ToolTip()

        tooltip.AutoPopDelay = 5000
        tooltip.InitialDelay = 1000
        tooltip.ReshowDelay = 500
        tooltip.ShowAlways = True
        tooltip.SetToolTip(txt_std_check, "min. 3 h, max. 10 h")
    End Sub


    ''' <summary>
    ''' BackgroundWorker DoWork handler, so it runs off the UI thread. It walks every row of gvview
    ''' and decides per row whether that program is due for download. Each chosen file is streamed
    ''' to disk with byte-range resume, after a disk-space check, and then tested for completeness.
    ''' The request, response, the streams bis and fos, buffer, curBytes, totBytes, loaded, speed
    ''' and timer are class fields. workerDisposing and the UI refresh share them, which is why they
    ''' are not locals.
    ''' </summary>
    Public Sub doWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles worker.DoWork

        ' A fresh Stopwatch per run. It measures the one-second windows used for the speed figure
        ' in the read loop.
        timer = New Stopwatch
        Dim gvDL_ignore As Boolean

        Dim gvredownload_bool As Boolean = False
        ' All three sizes are whole megabytes held as Integer, so the space check below works in
        ' MB.
        Dim gvSize_ExistingFile, gvSize_Download, gvFreeSpace As Integer
        Dim gvtemp_Link As String = ""

        'non-UI work

        Module1.gvDownload_active = True
        ' Per-run flags are reset here. gvDownload_canceled is polled before each row and again at
        ' the end of each download attempt, so a cancel takes effect between files, not
        ' mid-stream.
        Module1.gvEX_DL_Ordner_geleert = False
        Module1.gvDV_DL_Ordner_geleert = False
        Module1.gvEA_DL_Ordner_geleert = False
        Module1.gvET_DL_Ordner_geleert = False
        Module1.gvEO_DL_Ordner_geleert = False
        Module1.gvlast_downloaded_file = ""
        Module1.gvDownload_canceled = False
        Module1.gvDownloadErrorCounter = 0

        ' Each gvview row supplies a "Programm" key, the source "Link" and the target path "File".
        For gvDV_Row_Index = 0 To Module1.gvview.Count - 1

            gvtemp_Link = Module1.gvview(gvDV_Row_Index)("Link")

            ' The link is read before the cancel test, so a cancelled run still touches the
            ' current row's link but downloads nothing.
            If Module1.gvDownload_canceled = True Then Exit For

            ' Despite its name, gvDL_ignore = True means "download this row". It is reset to False
            ' for every row.
            gvDL_ignore = False

            ' For Express, the grid DGV_Installed is searched for a row whose name matches (note
            ' the leading space), whose Check column reads "Herunterladen..." and whose Download
            ' box is ticked. The link must also be non-empty. The first match logs the start and
            ' leaves the loop, so gvDL_ignore ends True only if some grid row matched.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "Express" Then

                For gvDGV_Row_Index = 0 To DGV_Installed.Rows.Count - 1
                    If gvtemp_Link <> "" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, gvDGV_Row_Index).Value = " dental/ortho Express" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Check").Index, gvDGV_Row_Index).Value = "Herunterladen..." And _
                            DGV_Installed.Item(DGV_Installed.Columns("Download").Index, gvDGV_Row_Index).Value = True Then
                        gvaktueller_Download = "dental / ortho Express"
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_ex_version)
                        gvfs.Close()
                        gvDL_ignore = True
                        Exit For
                    Else
                        gvDL_ignore = False
                    End If
                Next
            End If

            ' Same grid search as for Express; only the display name and the version variable
            ' written to the log differ.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "Dentvis" Then

                For gvDGV_Row_Index = 0 To DGV_Installed.Rows.Count - 1
                    If gvtemp_Link <> "" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, gvDGV_Row_Index).Value = " dental Vision" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Check").Index, gvDGV_Row_Index).Value = "Herunterladen..." And _
                            DGV_Installed.Item(DGV_Installed.Columns("Download").Index, gvDGV_Row_Index).Value = True Then
                        gvaktueller_Download = "dental Vision"
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_dv_version)
                        gvfs.Close()
                        gvDL_ignore = True
                        Exit For
                    Else
                        gvDL_ignore = False
                    End If
                Next
            End If

            ' Same grid search pattern, applied to the eArchiv entry.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "eArchiv" Then

                For gvDGV_Row_Index = 0 To DGV_Installed.Rows.Count - 1
                    If gvtemp_Link <> "" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, gvDGV_Row_Index).Value = " eArchiv" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Check").Index, gvDGV_Row_Index).Value = "Herunterladen..." And _
                            DGV_Installed.Item(DGV_Installed.Columns("Download").Index, gvDGV_Row_Index).Value = True Then
                        gvaktueller_Download = "eArchiv"
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_ea_version)
                        gvfs.Close()
                        gvDL_ignore = True
                        Exit For
                    Else
                        gvDL_ignore = False
                    End If
                Next
            End If

            ' Same grid search pattern, applied to the express Timer entry.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "Timer" Then

                For gvDGV_Row_Index = 0 To DGV_Installed.Rows.Count - 1
                    If gvtemp_Link <> "" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, gvDGV_Row_Index).Value = " express Timer" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Check").Index, gvDGV_Row_Index).Value = "Herunterladen..." And _
                            DGV_Installed.Item(DGV_Installed.Columns("Download").Index, gvDGV_Row_Index).Value = True Then
                        gvaktueller_Download = "express Timer"
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_et_version)
                        gvfs.Close()
                        gvDL_ignore = True
                        Exit For
                    Else
                        gvDL_ignore = False
                    End If
                Next
            End If

            ' Same grid search pattern, applied to the express Organizer entry.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "Organizer" Then

                For gvDGV_Row_Index = 0 To DGV_Installed.Rows.Count - 1
                    If gvtemp_Link <> "" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Programmname").Index, gvDGV_Row_Index).Value = " express Organizer" And _
                            DGV_Installed.Item(DGV_Installed.Columns("Check").Index, gvDGV_Row_Index).Value = "Herunterladen..." And _
                            DGV_Installed.Item(DGV_Installed.Columns("Download").Index, gvDGV_Row_Index).Value = True Then
                        gvaktueller_Download = "express Organizer"
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_eo_version)
                        gvfs.Close()
                        gvDL_ignore = True
                        Exit For
                    Else
                        gvDL_ignore = False
                    End If
                Next
            End If

            ' The self-update row does not consult the grid. It depends only on a non-empty link
            ' and gvSelfupdate_available, and it records the target path in
            ' gvDL_local_File_selfupdate for later use.
            If Module1.gvview(gvDV_Row_Index)("Programm") = "DLMGR" Then

                If gvtemp_Link <> "" And _
                        Module1.gvSelfupdate_available = True Then
                    gvaktueller_Download = "Download Manager"
                    gvDL_local_File_selfupdate = gvview(gvDV_Row_Index)("File")
                    gvfs = IO.File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   doWork: Start Download " & gvaktueller_Download & " " & gvsql_dlmgr_version)
                    gvfs.Close()
                    gvDL_ignore = True
                Else
                    gvDL_ignore = False
                End If
            End If

            ' The inner Do repeats one file only when an incomplete download is confirmed for
            ' retry. Every Exit Do abandons the current row and moves on to the next.
            If gvDL_ignore = True Then

                Do

                    ' With gvDonwloadOnlyAnschreiben set, only links containing "Anschreiben"
                    ' (case-insensitive) are fetched. Other links are skipped without raising the
                    ' error counter.
                    If gvDonwloadOnlyAnschreiben = True And InStr(gvtemp_Link, "Anschreiben", CompareMethod.Text) = 0 Then
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Download wird übersprungen, da kein Anschreiben")
                        gvfs.Close()
                        Exit Do
                    End If


                    ' If the URL is not reachable, the same link is tried once more with https. A
                    ' second failure shows a message box from this worker thread, counts one error
                    ' and skips the file.
                    If Module1.IsURLAvail(gvtemp_Link) = False Then
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Prüfung von '" & gvtemp_Link & "' fehlgeschlagen -> Datei existiert nicht")
                        gvfs.WriteLine(Now & "   doWork: versuche jetzt HTTPS-Verbindung...")
                        gvfs.Close()

                        ' Start 1 and count -1 mean every occurrence is replaced, matched
                        ' case-insensitively. The changed link is kept for the rest of this row's
                        ' attempts.
                        gvtemp_Link = Replace(gvtemp_Link, "http://", "https://", 1, -1, CompareMethod.Text)
                        If IsURLAvail(gvtemp_Link) = False Then
                            MessageBox.Show("Das Update '" & gvaktueller_Download & "' konnte nicht heruntergeladen werden", "Download fehlgeschlagen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            gvfs = IO.File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   doWork: Download von '" & gvtemp_Link & "' fehlgeschlagen -> Datei existiert nicht")
                            gvfs.Close()
                            gvDownloadErrorCounter += 1

                            Exit Do
                        End If
                    End If

                    ' This callback is process-wide on ServicePointManager, so it also applies to
                    ' every later web request. It accepts a server certificate only when no SSL
                    ' policy errors are reported.
                    ServicePointManager.ServerCertificateValidationCallback = Function(certSender As Object, cert As X509Certificate, chain As X509Chain, sslErrors As SslPolicyErrors) sslErrors = SslPolicyErrors.None

                    Try
                        request = HttpWebRequest.Create(gvtemp_Link)
                        request.Timeout = 60000
                        request.Proxy = Nothing
                        ' Asks for bytes from curBytes to the end. curBytes is 0 for a fresh file
                        ' (a range starting at byte 0) and greater than 0 only when continuing a
                        ' partial one.
                        request.AddRange(CInt(curBytes))
                        response = request.GetResponse()

                        ' A server that ignores the Range header answers 200 rather than 206.
                        ' Resetting curBytes then routes the code to the Create branch, so the
                        ' full body overwrites the file instead of being appended to it.
                        If response.StatusCode <> HttpStatusCode.PartialContent Then
                            curBytes = 0
                        End If

                        bis = response.GetResponseStream

                    Catch ex As Exception
                        ' Connection errors are logged and counted, and the row is abandoned. The
                        ' request and response are still released in the Try block after this
                        ' loop.
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Download Fehler = " & ex.Message)
                        gvfs.Close()
                        gvDownloadErrorCounter += 1


                        Exit Do
                    End Try
                    ' Bytes are converted to MB with CInt rounding. On a resumed request
                    ' ContentLength covers only the remaining bytes, and an unknown length of -1
                    ' rounds to 0 MB.
                    gvSize_Download = CInt(response.ContentLength / 1024 / 1024)

                    gvFreeSpace = DriveSpace.gvGetFreeSpace(Module1.gvCFServerroot)

                    ' The size of a file already at the target path is added back into the space
                    ' budget below.
                    If IO.File.Exists(Module1.gvview(gvDV_Row_Index)("File")) = True Then
                        gvSize_ExistingFile = CInt(My.Computer.FileSystem.GetFileInfo(Module1.gvview(gvDV_Row_Index)("File")).Length / 1024 / 1024)
                    Else
                        gvSize_ExistingFile = 0
                    End If


                    ' Requires at least 2048 MB to remain after the download. Example: existing
                    ' 100, download 500, free 2400 gives 100 - 500 + 2400 = 2000. That is under
                    ' 2048, so the file is skipped and counted as an error.
                    If gvSize_ExistingFile - gvSize_Download + gvFreeSpace < 2048 Then

                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: SizeExistingFile: " & gvSize_ExistingFile & " - SizeDownload: " & gvSize_Download & " = FreeSpace: " & (gvSize_ExistingFile - gvSize_Download + gvFreeSpace))
                        gvfs.WriteLine(Now & "   doWork: Schwellwert von 2048 MB unterschritten. Die Datei " & gvview(gvDV_Row_Index)("File") & " wird nicht heruntergeladen")
                        gvfs.Close()
                        MessageBox.Show("Die Datei" & ControlChars.Cr & ControlChars.Cr & Module1.gvview(gvDV_Row_Index)("File") & ControlChars.Cr & ControlChars.Cr & _
                                        "kann nicht heruntergeladen werden, weil sonst nicht mehr genügend Speicher auf dem Windows-Laufwerk frei wäre." & ControlChars.Cr & _
                                        "Bitte korrigieren und den Download noch einmal starten.", "Achtung", _
                                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        gvDownloadErrorCounter += 1

                        Exit Do
                    End If


                    ' On resume the file is opened for append, and the expected total is the
                    ' remaining length plus the bytes already written. Otherwise it is created or
                    ' truncated, and the total is the whole ContentLength.
                    If curBytes > 0 Then
                        fos = New IO.FileStream(Module1.gvview(gvDV_Row_Index)("File"), IO.FileMode.Append, IO.FileAccess.Write)
                        totBytes = response.ContentLength + curBytes
                    Else
                        totBytes = response.ContentLength

                        Try
                            fos = New IO.FileStream(Module1.gvview(gvDV_Row_Index)("File"), IO.FileMode.Create, IO.FileAccess.Write)

                        Catch ex As Exception
                            MsgBox(ex.Message & vbCr & _
                                   "Es wird versucht, das nächste Update herunterzuladen...", _
                                   MsgBoxStyle.OkOnly, "F E H L E R")

                            gvDownloadErrorCounter += 1
                            Exit Do

                        End Try

                        ' Only fresh (non-resumed) downloads update gvlast_downloaded_file.
                        gvlast_downloaded_file = Module1.gvview(gvDV_Row_Index)("File")
                    End If

                    timer.Start()

                    Try

                        ' Each pass reads up to buffer.Length bytes and writes exactly readBytes
                        ' of them. It then advances curBytes (the resume position) and loaded
                        ' (bytes in the current speed window). A Read returning 0 marks the end of
                        ' the stream.
                        Do
                            readBytes = bis.Read(buffer, 0, buffer.Length)
                            fos.Write(buffer, 0, readBytes)
                            curBytes += readBytes
                            loaded += readBytes

                            ' Once a window reaches at least 1 s, speed is set to the window's
                            ' bytes divided by 1024, formatted to two decimals. Example: 2,560,000
                            ' bytes gives 2500.00. The window then restarts from zero.
                            If timer.ElapsedMilliseconds >= 1000 Then
                                speed = 0
                                speed = FormatNumber(loaded / 1024, 2)
                                loaded = 0
                                timer.Reset()
                                timer.Start()
                            End If

                            ' Invoke is synchronous: the worker waits while refreshGUI and the
                            ' label update run on the UI thread, once per chunk read.
                            Invoke(New MethodInvoker(Sub()
                                                         refreshGUI()
                                                         ToolStrip_lbl_Download_File.Text = "Heruntergeladen wird: " & gvaktueller_Download
                                                     End Sub))
                            Module1.gvakt_DL_IconTray = gvaktueller_Download


                        Loop Until readBytes = 0

                        ' Both streams are closed before FileLen, so the length check sees all
                        ' data that was written.
                        fos.Close()
                        bis.Close()

                        ' Allows a shortfall of up to 2048 bytes. Example: totBytes 10,000,000
                        ' against a file of 9,990,000 is 10,000 bytes short, so the user is asked.
                        ' Answering Yes sets gvredownload_bool, and the outer Do runs this file
                        ' again.
                        If (totBytes - FileLen(Module1.gvview(gvDV_Row_Index)("File"))) > 2048 Then
                            Dim gvstr_Frage As String = "Eine Datei von '" & gvaktueller_Download & "' ist nicht vollständig heruntergeladen worden. Soll es erneut versucht werden?"
                            Dim gvMBres As DialogResult = MessageBox.Show(gvstr_Frage, "Datei erneut herunterladen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            If gvMBres = Windows.Forms.DialogResult.Yes Then
                                gvfs = IO.File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now & "   doWork: Download '" & gvview(gvDV_Row_Index)("File") & "' nicht vollständig, wird wiederholt...: (" & (totBytes - FileLen(Module1.gvview(gvDV_Row_Index)("File"))) & " Bytes Differenz)")
                                gvfs.Close()
                                gvredownload_bool = True
                            Else
                                gvfs = IO.File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now & "   doWork: Download '" & gvview(gvDV_Row_Index)("File") & "' nicht vollständig, wird nicht wiederholt...")
                                gvfs.Close()

                                gvredownload_bool = False
                            End If

                        Else
                            gvfs = IO.File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   doWork: Download '" & gvview(gvDV_Row_Index)("File") & "' ist innerhalb des Toleranzbereichs von 2048 Bytes (" & (totBytes - FileLen(Module1.gvview(gvDV_Row_Index)("File"))) & " Bytes Differenz)")
                            gvfs.Close()

                            gvredownload_bool = False
                        End If


                        ' Progress bar updates must run on the UI thread, hence the Invoke.
                        Invoke(New MethodInvoker(Sub() ToolStripProgressBar.Value = 0))

                        ' Any exception from the taskbar progress call is swallowed, so it cannot
                        ' abort a finished download.
                        Try
                            Windows7.DesktopIntegration.WindowsForms.WindowsFormsExtensions.SetTaskbarProgress(ToolStripProgressBar)
                        Catch ex As Exception
                        End Try


                        ' Resetting curBytes to 0 makes a repeat, or the next file, request from
                        ' byte 0 and take the Create branch.
                        timer.Stop()
                        readBytes = 0
                        curBytes = 0
                        totBytes = 0
                        gvfs = IO.File.AppendText(gvLogDateiname)

                        ' The end-of-download log line picks the version variable that matches the
                        ' row's Programm value, as the start line did.
                        If Module1.gvview(gvDV_Row_Index)("Programm") = "Express" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_ex_version)
                        End If

                        If Module1.gvview(gvDV_Row_Index)("Programm") = "Dentvis" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_dv_version)
                        End If

                        If Module1.gvview(gvDV_Row_Index)("Programm") = "eArchiv" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_ea_version)
                        End If

                        If Module1.gvview(gvDV_Row_Index)("Programm") = "Timer" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_et_version)
                        End If

                        If Module1.gvview(gvDV_Row_Index)("Programm") = "Organizer" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_eo_version)
                        End If

                        If Module1.gvview(gvDV_Row_Index)("Programm") = "DLMGR" Then
                            gvfs.WriteLine(Now & "   doWork: Ende Download " & gvaktueller_Download & " " & gvsql_dlmgr_version)
                        End If

                        gvfs.Close()

                    Catch ex As Exception

                        ' A failure mid-stream is logged and counted. Datei_freigeben then closes
                        ' the file and resets curBytes, and the outer loop condition decides
                        ' whether to try again.
                        gvfs = IO.File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   doWork: Abbruch Download =" & ex.Message)
                        gvfs.Close()
                        gvDownloadErrorCounter += 1
                        Datei_freigeben(fos)

                    End Try

                Loop Until gvredownload_bool = False Or gvDownload_canceled = True

            End If


            ' Runs after every row, including skipped ones. Exceptions are ignored, so a missing
            ' or already closed request or response does nothing here.
            Try
                request.Abort()
                response.Close()
            Catch ex As Exception
            End Try

        Next

        ' CancelAsync and Dispose are called from inside DoWork. Dispose raises Disposed, which
        ' runs workerDisposing to close the shared streams and connection once more.
        worker.CancelAsync()
        worker.Dispose()

    End Sub

    ''' <summary>
    ''' Nach einem Fehler mitten in einer Datei: die Datei wird freigegeben, und die nächste beginnt
    ''' wieder bei Byte 0.
    ''' </summary>
    Private Sub Datei_freigeben(datei As IO.FileStream)
        ' Close errors, including a Nothing stream, are swallowed, so the reset of curBytes below
        ' is always reached.
        Try
            datei.Close()
        Catch ex As Exception
        End Try
        curBytes = 0
    End Sub

    ''' <summary>
    ''' Handles Disposed. Streams and connection are closed in separate Try blocks, so a failure
    ''' closing the streams still lets the request be aborted. Inside each block, an exception from
    ''' the first call skips the second.
    ''' </summary>
    Private Sub workerDisposing(sender As Object, e As EventArgs) Handles worker.Disposed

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

    End Sub

End Class
