Imports System.IO
Imports System.Net
Imports System.Text

Module Datenbankzugriff

    ''' <summary>
    ''' Schickt data als Formular-POST an url und gibt den Text der Antwort zurück. Bei jedem
    ''' Fehler kommt "Verbindungsfehler" zurück, darauf prüfen die Aufrufer.
    ''' </summary>
    Public Function MySQL_Zugriff(ByVal url As String, ByVal method As String, ByVal data As String) As String
        Try
            ' Nur Zertifikate ohne Fehler werden angenommen, wie bei den Downloads.
            ServicePointManager.ServerCertificateValidationCallback = Function(s, cert, chain, ssl) ssl = Security.SslPolicyErrors.None

            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = method
            request.Timeout = 30 * 1000
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(data)
            request.ContentLength = bytes.Length
            Using stream As Stream = request.GetRequestStream()
                stream.Write(bytes, 0, bytes.Length)
            End Using

            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   MySQL_Zugriff: " & url & " = " & ex.Message)
            gvfs.Close()
            Return "Verbindungsfehler"
        End Try
    End Function

End Module
