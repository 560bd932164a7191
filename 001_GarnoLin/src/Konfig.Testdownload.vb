Imports System.IO
Imports System.ComponentModel
Imports System.Net

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Lets the worker thread run refreshGUI through Invoke, so the progress controls are changed
    ''' on the UI thread. The returned object is not used.
    ''' </summary>
    Private Delegate Function refreshGUIDel() As Object 'Delegate for progress bar usage 


    Private Sub TestDownloadWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles TestDownloadWorker.DoWork
        timer = New Stopwatch()

        Dim ans As Object = InputBox("Bitte den Link der Internetdatei eingeben, die heruntergeladen werden soll. Die Datei wird im Ordner %TEMP% gespeichert.", "Eingabe Link")
        Dim newFilePath As Object

        If ans IsNot "" Then


            Try
                Dim TEMP As String = Environ("TEMP") 'Temp-Ordner finden
                Dim parts() As String = Split(CType(ans, String), "/")
                newFilePath = TEMP.TrimEnd("\"c) + "\" + parts(parts.Length - 1)


                ' Sets a process-wide callback that accepts a server certificate only when
                ' SslPolicyErrors is None. The setting stays in force for every later request of
                ' the application.
                ServicePointManager.ServerCertificateValidationCallback =
                Function(ByVal s As Object,
                        ByVal cert As System.Security.Cryptography.X509Certificates.X509Certificate,
                        ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                        ByVal ssl As System.Net.Security.SslPolicyErrors) ssl = System.Net.Security.SslPolicyErrors.None


                Dim request As HttpWebRequest = CType(WebRequest.Create(ans), HttpWebRequest)
                request.Timeout = 60000
                request.Proxy = Nothing
                ' Asks for the bytes from curBytes onward, so a kept partial file can be
                ' continued. With curBytes 0 the whole file is requested.
                request.AddRange(CInt(curBytes))
                Dim response As HttpWebResponse = CType(request.GetResponse, HttpWebResponse)


                ' A server that ignores the range sends the full file instead of 206. The offset
                ' is then dropped, and the file is rewritten from the start rather than appended
                ' to.
                If response.StatusCode <> HttpStatusCode.PartialContent Then
                    curBytes = 0
                End If

                bis = response.GetResponseStream()


                If curBytes > 0 Then
                    fos = New FileStream(newFilePath, FileMode.Append, FileAccess.Write) 'If the user select to keep his broken downloads and he downloads it again this will put the content at the end of the file because the total bytes are a part in his storage too
                    ' Example: 400 bytes already on disk plus a ContentLength of 600 for the rest
                    ' give totBytes 1000, so progress covers the whole file.
                    totBytes = response.ContentLength + curBytes 'Add total length to total bytes
                Else
                    totBytes = response.ContentLength  'Get total length of the file without adding the total bytes
                    fos = New FileStream(newFilePath, FileMode.Create, FileAccess.Write) 'Open a stream to save the incoming bytes at the start of the file
                End If
                timer.Start()
                While True
                    readBytes = bis.Read(buffer, 0, buffer.Length)
                    ' Read returns 0 only at the end of the stream. The counters are reset here so
                    ' the next run starts a new file.
                    If readBytes = 0 Then 'What happens when the file has been downloaded?
                        Invoke(New MethodInvoker(Sub() ToolStripProgressBar.Value = 0))
                        Try
                            ' Taskbar progress is optional, so any failure there is ignored and
                            ' cannot abort a finished download.
                            Windows7.DesktopIntegration.WindowsForms.WindowsFormsExtensions.SetTaskbarProgress(ToolStripProgressBar)
                        Catch ex As Exception
                        End Try

                        timer.Stop()
                        fos.Close()
                        bis.Close()
                        readBytes = 0

                        curBytes = 0
                        totBytes = 0
                        Exit While
                    End If

                    fos.Write(buffer, 0, readBytes)
                    ' curBytes counts the whole file for progress and resume. loaded counts only
                    ' the current one-second window.
                    curBytes += readBytes
                    loaded += readBytes


                    ' About once a second the window closes. For example, loaded = 512000 gives
                    ' speed 500 (KB, two decimals), and then the counter and stopwatch restart.
                    If (timer.ElapsedMilliseconds >= 1000) Then
                        speed = 0

                        speed = FormatNumber(loaded / 1024, 2) 'Must be loaded because at this point in the neverending while cycle this ditchy loaded variable has been set to 0
                        loaded = 0

                        timer.Reset()
                        timer.Start()

                    End If
                    ' Runs after every chunk, not once a second, so refreshGUI sees curBytes and
                    ' totBytes as they grow.
                    Invoke(New refreshGUIDel(AddressOf refreshGUI))
                End While

                gvDL_Fertig = "Ja"
                timer.Stop()

                url = ""
                des = ""
                readBytes = 0
                Me.curBytes = 0
                Me.totBytes = 0
                Invoke(New MethodInvoker(Sub() ToolStripProgressBar.Visible = False))
                ' Dispose raises the Disposed event, whose handler closes fos and bis again.
                TestDownloadWorker.CancelAsync()
                TestDownloadWorker.Dispose()

            Catch ex As Exception

                MessageBox.Show("Fehler beim manuellen Download: " & ex.Message, "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' "Nein" also makes RunWorkerCompleted show its failure box, so the user sees two
                ' messages.
                gvDL_Fertig = "Nein"
                Datei_freigeben(fos)

            End Try
        End If

    End Sub

    Private Sub TestDownloadWorker_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles TestDownloadWorker.Disposed
        fos.Close()
        bis.Close()
    End Sub

    ''' <summary>
    ''' Runs after DoWork returns, whether it succeeded or failed. Only gvDL_Fertig decides which
    ''' box appears.
    ''' </summary>
    Private Sub TestDownloadWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles TestDownloadWorker.RunWorkerCompleted
        If gvDL_Fertig = "Ja" Then
            MessageBox.Show("Der Download ist abgeschlossen", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Der Download wurde NICHT erfolgreich abgeschlossen!", "Fehler", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub LinkLabel_Webseite_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Webseite.LinkClicked
        ' Opens the practice web page with the handler Windows has registered for the address.
        System.Diagnostics.Process.Start("https://www.praxis-homepage.example")
    End Sub
End Class
