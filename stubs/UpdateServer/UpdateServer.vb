' Stand-in for the vendor's update and download web server (download.example, updates.example,
' download.updates.example over HTTPS), which is not available here. It answers on this machine
' (https://*:443/, the names point to 127.0.0.1, see setup.sh) from a data folder of plain files:
'   praxen.txt     the practices: ID|practice|place|Express variant|download manager's host name
'   programme.txt  per program (ex, dv, ea, et, eo, dlmgr): code|version|download active|files under files/ (";")
'   cfsetups.txt   the setup files: file|version|folder under files/|PfadServer|Zuordnung|Versionsvergleich|DeleteFileOnServer
'   files/         the files to download (GET, with Range)
' The POST endpoints answer as the program parses them: fields joined by "???", each row ended by "?S?".
' Service-contract dates are always "0000-00-00". Reports to Insert_Delete_DownloadDate_Updates.php are
' appended as lines to the report file.
'   mono UpdateServer.exe [data folder] [report file]
Module UpdateServer

    Const KeineEinträge As String = "Keine passenden Einträge vorhanden."
    Private Daten As String
    Private Meldungen As String

    Sub Main(args As String())
        Daten = Path.GetFullPath(If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data")))
        Meldungen = Path.GetFullPath(If(args.Length > 1, args(1), Path.Combine(Path.GetTempPath(), "UpdateServer-Meldungen.log")))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("https://*:443/")
        listener.Start()
        Console.WriteLine("UpdateServer: https://*:443/, data " & Daten & ", reports " & Meldungen)
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Beantworten(ctx))
        Loop
    End Sub

    Private Sub Beantworten(ctx As HttpListenerContext)
        Try
            Dim pfad As String = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath).TrimStart("/"c)
            Dim host As String = ctx.Request.Url.Host
            If ctx.Request.HttpMethod <> "POST" Then
                Datei_senden(ctx, pfad)
                Return
            End If
            Dim f As Dictionary(Of String, String) = Formular(ctx.Request)
            Select Case pfad
                Case "Abfrage_DLMGR_Praxis_POST.php" : Senden(ctx, 200, Praxis_suchen(f))
                Case "Abfrage_DLMGR_POST.php" : Senden(ctx, 200, Praxiszeile(f, host))
                Case "Abfrage_DLMGR_cfsetups_POST.php" : Senden(ctx, 200, Cfsetups(f, host))
                Case "Insert_Delete_DownloadDate_Updates.php" : Senden(ctx, 200, Melden(f, host))
                Case Else : Senden(ctx, 404, "Not Found")
            End Select
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        Finally
            ctx.Response.Close()
        End Try
    End Sub

    ' Form fields of the body, URL-decoded (UTF-8).
    Private Function Formular(request As HttpListenerRequest) As Dictionary(Of String, String)
        Dim f As New Dictionary(Of String, String)
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            For Each paar In reader.ReadToEnd().Split("&"c).Where(Function(p) p <> "")
                Dim teile = paar.Split({"="c}, 2)
                f(WebUtility.UrlDecode(teile(0))) = If(teile.Length > 1, WebUtility.UrlDecode(teile(1)), "")
            Next
        End Using
        Return f
    End Function

    Private Function Wert(f As Dictionary(Of String, String), name As String) As String
        Return If(f.ContainsKey(name), f(name), "")
    End Function

    ' The data file's rows, fields split at "|"; empty lines and "#" comments left out.
    Private Function Zeilen(datei As String) As List(Of String())
        Return File.ReadAllLines(Path.Combine(Daten, datei), Encoding.UTF8).Where(Function(z) z.Trim() <> "" AndAlso Not z.StartsWith("#")).Select(Function(z) z.Split("|"c)).ToList()
    End Function

    ' The practice's ID: found by its ID, else by practice and place (ignoring case).
    Private Function Praxis_suchen(f As Dictionary(Of String, String)) As String
        Dim praxen = Zeilen("praxen.txt")
        Dim p = praxen.FirstOrDefault(Function(z) Wert(f, "praxisid") <> "" AndAlso z(0) = Wert(f, "praxisid"))
        If p Is Nothing Then p = praxen.FirstOrDefault(Function(z) Wert(f, "praxis") <> "" AndAlso String.Equals(z(1), Wert(f, "praxis"), StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(z(2), Wert(f, "ort"), StringComparison.OrdinalIgnoreCase))
        Return If(p Is Nothing, KeineEinträge, p(0) & "?S?")
    End Function

    ' The practice's row, 28 fields: practice, place, Express variant, then version, links and
    ' download-active flag of ex, dv, ea, et, eo and dlmgr, the five contract dates, the download
    ' manager's host name and the COMM contract date.
    Private Function Praxiszeile(f As Dictionary(Of String, String), host As String) As String
        Dim p = Zeilen("praxen.txt").FirstOrDefault(Function(z) Wert(f, "praxisid") <> "" AndAlso z(0) = Wert(f, "praxisid"))
        If p Is Nothing Then Return KeineEinträge
        Dim programme = Zeilen("programme.txt")
        Dim felder As New List(Of String) From {p(1), p(2), p(3)}
        For Each kürzel In {"ex", "dv", "ea", "et", "eo", "dlmgr"}
            Dim prog = programme.First(Function(z) z(0) = kürzel)
            felder.Add(prog(1))
            felder.Add(String.Join(";", prog(3).Split(";"c).Where(Function(d) d <> "").Select(Function(d) "https://" & host & "/" & d)))
            felder.Add(prog(2))
        Next
        felder.AddRange({"0000-00-00", "0000-00-00", "0000-00-00", "0000-00-00", "0000-00-00", p(4), "0000-00-00"})
        Return String.Join("???", felder) & "?S?"
    End Function

    ' The setup files, 8 fields each: file, version, web folder, size of the file here, PfadServer,
    ' Zuordnung, Versionsvergleich, DeleteFileOnServer.
    Private Function Cfsetups(f As Dictionary(Of String, String), host As String) As String
        If Wert(f, "prog") <> "true" Then Return KeineEinträge
        Dim antwort As New StringBuilder
        For Each z In Zeilen("cfsetups.txt")
            Dim datei As New FileInfo(Path.Combine(Daten, "files", z(2), z(0)))
            antwort.Append(String.Join("???", {z(0), z(1), "https://" & host & "/" & z(2), If(datei.Exists, datei.Length, 0).ToString(), z(3), z(4), z(5), z(6)}) & "?S?")
        Next
        Return If(antwort.Length = 0, KeineEinträge, antwort.ToString())
    End Function

    Private Function Melden(f As Dictionary(Of String, String), host As String) As String
        SyncLock Meldungen
            File.AppendAllText(Meldungen, Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & host & vbTab & String.Join(vbTab, f.Select(Function(kv) kv.Key & "=" & kv.Value)) & vbLf, New UTF8Encoding(False))
        End SyncLock
        Return "OK"
    End Function

    ' A file under files/; "Range: bytes=from-[to]" gives 206 with Content-Range.
    Private Sub Datei_senden(ctx As HttpListenerContext, pfad As String)
        Dim wurzel As String = Path.Combine(Daten, "files") & Path.DirectorySeparatorChar
        Dim datei As String = Path.GetFullPath(Path.Combine(wurzel, pfad))
        If Not datei.StartsWith(wurzel) OrElse Not File.Exists(datei) Then
            Senden(ctx, 404, "Not Found")
            Return
        End If
        Using inhalt As New FileStream(datei, FileMode.Open, FileAccess.Read)
            Dim von As Long = 0, bis As Long = inhalt.Length - 1
            Dim bereich = RegularExpressions.Regex.Match(If(ctx.Request.Headers("Range"), ""), "^bytes=(\d+)-(\d*)$")
            If bereich.Success Then
                von = CLng(bereich.Groups(1).Value)
                If bereich.Groups(2).Value <> "" Then bis = Math.Min(bis, CLng(bereich.Groups(2).Value))
                If von > bis Then
                    ctx.Response.AddHeader("Content-Range", "bytes */" & inhalt.Length)
                    Senden(ctx, 416, "Range Not Satisfiable")
                    Return
                End If
                ctx.Response.StatusCode = 206
                ctx.Response.AddHeader("Content-Range", "bytes " & von & "-" & bis & "/" & inhalt.Length)
            End If
            ctx.Response.ContentType = "application/octet-stream"
            ctx.Response.ContentLength64 = bis - von + 1
            ' In Stücken, so dass auch große Dateien nicht ganz in den Speicher müssen
            inhalt.Position = von
            Dim puffer(65535) As Byte, rest As Long = bis - von + 1
            Do While rest > 0
                Dim n As Integer = inhalt.Read(puffer, 0, CInt(Math.Min(puffer.Length, rest)))
                ctx.Response.OutputStream.Write(puffer, 0, n)
                rest -= n
            Loop
        End Using
    End Sub

    Private Sub Senden(ctx As HttpListenerContext, status As Integer, text As String)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(text)
        ctx.Response.StatusCode = status
        ctx.Response.ContentType = "text/html; charset=utf-8"
        ctx.Response.ContentLength64 = bytes.Length
        ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

End Module
