Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Drawing.Drawing2D
Imports Microsoft.Win32.TaskScheduler

Partial Module Module1

    ''' <summary>
    ''' Removes every dot from a version string and parses what remains as one integer, so "1.2.3"
    ''' becomes 123 and "10.0.1" becomes 1001. CInt throws on an empty string, on text that is not
    ''' numeric, and on a result above Integer.MaxValue.
    ''' </summary>
    Public Function Versionspunkt_entfernen(str As String) As Integer
        str = Replace(str, ".", "")
        Versionspunkt_entfernen = CInt(str)
        Return Versionspunkt_entfernen
    End Function

    ''' <summary>
    ''' Deletes files directly in the public CfDownloadManager log folder whose last write, rounded
    ''' to whole days, lies more than Dauer days back. Subfolders are not visited. GetFiles throws
    ''' if the folder does not exist, and the exception goes to the caller.
    ''' </summary>
    Function LOGs_loeschen(Dauer As Integer)

        Dim Pfad As String = Environ("PUBLIC") + "\" + "QuaroZo\Log\CfDownloadManager"
        ' Drops a trailing backslash but keeps a drive root such as "C:\" (length 3), so that
        ' appending "\" & name below yields exactly one separator.
        If Pfad.EndsWith("\") And Pfad.Length > 3 Then Pfad = Pfad.Substring(0, Pfad.Length - 1)

        Dim objDirInfo As New System.IO.DirectoryInfo(Pfad), objFileInfo As System.IO.FileInfo
        For Each objFileInfo In objDirInfo.GetFiles
            Dim diff As TimeSpan

            diff = Now - New System.IO.FileInfo(Pfad & "\" & objFileInfo.Name).LastWriteTime
            ' Math.Round with 0 digits rounds half to even. With Dauer 30, a file 30.4 days old
            ' rounds to 30 and stays, 30.5 also rounds to 30 and stays, and 30.6 rounds to 31 and
            ' is deleted.
            If CInt(String.Format("{0}", Math.Round(diff.TotalDays, 0))) > Dauer Then
                My.Computer.FileSystem.DeleteFile(Pfad & "\" & objFileInfo.Name)
            End If
        Next

    End Function

    Public Function GetFileNameFromURL(ByVal URL As String) As String

        If URL.IndexOf("/"c) = -1 Then Return String.Empty
        Return "\" & URL.Substring(URL.LastIndexOf("/"c) + 1)

    End Function

    ''' <summary>
    ''' Registers a logon-triggered task named VelbeNix in the root folder of the Windows Task
    ''' Scheduler. It starts GarnoLin.exe from the application's startup folder with the argument
    ''' "task". Delete_Task removes the task again by the same name.
    ''' </summary>
    Function Create_Task()

        Using ts As TaskService = New TaskService()


            ' Create a new task definition and assign properties
            Dim td As TaskDefinition = ts.NewTask
            td.RegistrationInfo.Description = "QuaroZo Download Manager"

            ' Create a trigger and assign properties
            Dim MyTrigger As New LogonTrigger
            td.Triggers.Add(MyTrigger)

            ' The delay is set after the trigger was added, which still works because the
            ' collection holds this same trigger object, and registration below reads the delay
            ' from it. The program therefore starts 60 seconds after logon.
            MyTrigger.Delay = TimeSpan.FromSeconds(60)

            ' Create an action that will launch GarnoLin.exe with START when the trigger fires
            Dim command As String = System.Windows.Forms.Application.StartupPath & "\GarnoLin.exe"
            ' Runs the interpreter named in ComSpec as: /c start "" "<path>\GarnoLin.exe" task.
            ' The empty quoted pair is the window title that start expects, so the quoted program
            ' path is not taken as the title. Because start returns at once, cmd ends while
            ' GarnoLin keeps running.
            td.Actions.Add(New ExecAction(Environ("ComSpec"), "/c start """" """ & command & """ task", Nothing))

            ' Highest run level starts the program elevated. The principal is a group given by the
            ' name written here, so that name has to exist as a group on the machine.
            td.Principal.RunLevel = TaskRunLevel.Highest
            td.Principal.GroupId = "Administratoren"

            ' Register the task in the root folder
            ts.RootFolder.RegisterTaskDefinition("VelbeNix", td)

        End Using

    End Function

    ''' <summary>
    ''' Removes the task that Create_Task registered, using the same name. Every exception is
    ''' swallowed, including the one for a task that does not exist, so calling it without a
    ''' registered task is harmless.
    ''' </summary>
    Function Delete_Task()
        Try
            Using ts As TaskService = New TaskService()


                ' Create a new task definition and assign properties
                Dim td As TaskDefinition = ts.NewTask

                ts.RootFolder.DeleteTask("VelbeNix")
            End Using

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' True when a request to sURL yields a response within 60 seconds. GetResponse throws on error
    ''' status codes such as 404, on timeouts and on DNS failures. Each of these is logged with its
    ''' message and counts as not available.
    ''' </summary>
    Function IsURLAvail(ByVal sURL As String) As Boolean
        'Returns wether an URL is availabe or not
        Try

            ' Sets the process-wide validation callback. It accepts a server certificate only when
            ' no SSL policy errors were reported, and it stays in force for every later HTTPS
            ' request in the process.
            Dim serverval As System.Net.Security.RemoteCertificateValidationCallback =
                Function(s, cert, chain, ssl) ssl = System.Net.Security.SslPolicyErrors.None
            Net.ServicePointManager.ServerCertificateValidationCallback = serverval

            Dim webReq As System.Net.HttpWebRequest = DirectCast(HttpWebRequest.Create(sURL), HttpWebRequest)
            webReq.Timeout = 60 * 1000
            webReq.Proxy = WebRequest.DefaultWebProxy
            ' Using System.Net.CredentialCache.DefaultCredentials is mandatory
            ' if you use DefaultWebProxy. Otherwise the web request will fail
            ' with hresult=-2147012889.
            webReq.Credentials = System.Net.CredentialCache.DefaultCredentials

            ' Only reaching the server matters here: the body is never read, and the request is
            ' aborted and the response closed at once so the connection is released.
            Dim response As System.Net.WebResponse = webReq.GetResponse
            webReq.Abort()
            response.Close()
            IsURLAvail = True
        Catch ex As Exception
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   IsURLAvail: " & "Prüfen, ob Datei '" & sURL & "' verfügbar ist = " & ex.Message)
            gvfs.Close()
            IsURLAvail = False
        End Try

    End Function

    ''' <summary>
    ''' Clips the object passed as was to a rectangle with rounded corners. The path runs clockwise
    ''' from the top edge, with a quarter arc in each corner whose bounding box is radius by radius.
    ''' Example: x 0, width 100, radius 20 gives a top line from 20 to 80 and a top-right arc in the
    ''' box from 80 to 100.
    ''' </summary>
    Function abrunden(was As Object, x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer)
        Dim gp As New GraphicsPath

        gp.AddLine(x + radius, y, x + width - radius, y)
        gp.AddArc(x + width - radius, y, radius, radius, 270, 90)
        gp.AddLine(x + width, y + radius, x + width, y + height - radius)
        gp.AddArc(x + width - radius, y + height - radius, radius, radius, 0, 90)
        gp.AddLine(x + width - radius, y + height, x + radius, y + height)
        gp.AddArc(x, y + height - radius, radius, radius, 90, 90)
        gp.AddLine(x, y + height - radius, x, y + radius)
        gp.AddArc(x, y, radius, radius, 180, 90)
        gp.CloseFigure()
        ' Late-bound assignment: was must expose a settable Region property, as a Form or Control
        ' does, or a missing-member exception is raised at run time.
        was.region = New Region(gp)
        gp.Dispose()

    End Function

    ''' <summary>
    ''' Deletes any file under gvDL_Verz, at any depth, whose rounded age in days exceeds Dauer,
    ''' using the same rounding as LOGs_loeschen, and logs each deletion. Folders stay in place even
    ''' when they end up empty. A locked file makes DeleteFile throw, which ends the loop and passes
    ''' the exception to the caller.
    ''' </summary>
    Function DownloadDateien_loeschen(ByVal Dauer As Integer)

        ' Prüft, ob das Verzeichnis existiert
        If Directory.Exists(gvDL_Verz) Then
            'if existiert
            ' Pfad existiert, frage die Daten dieses Dir ab
            Dim objDirInfo As New System.IO.DirectoryInfo(gvDL_Verz),
                objFileInfo As System.IO.FileInfo
            ' GetFiles builds the complete array before the loop starts, so deleting files inside
            ' the loop does not disturb the iteration.
            For Each objFileInfo In objDirInfo.GetFiles("*.*", SearchOption.AllDirectories)
                Dim diff As TimeSpan

                diff = Now - New System.IO.FileInfo(objFileInfo.FullName).LastWriteTime
                If CInt(String.Format("{0}", Math.Round(diff.TotalDays, 0))) > Dauer Then
                    My.Computer.FileSystem.DeleteFile(objFileInfo.FullName)
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   DownloadDateien_loeschen: " & objFileInfo.FullName & " gelöscht, weil älter als 30 Tage")
                    gvfs.Close()
                End If

            Next
        End If

    End Function

    ''' <summary>
    ''' Deletes every file under Pfad at any depth and keeps the folder tree.
    ''' </summary>
    Function DownloadDateien_vor_neuem_Update_loeschen(ByVal Pfad As String)

        ' Prüft, ob das Verzeichnis existiert
        If Directory.Exists(Pfad) Then
            'if existiert
            ' Pfad existiert, frage die Daten dieses Dir ab
            Dim objDirInfo As New System.IO.DirectoryInfo(Pfad),
                objFileInfo As System.IO.FileInfo
            For Each objFileInfo In objDirInfo.GetFiles("*.*", SearchOption.AllDirectories)
                My.Computer.FileSystem.DeleteFile(objFileInfo.FullName)
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   DownloadDateien_vor_neuem_Update_loeschen: " & objFileInfo.FullName & " gelöscht, weil neues Update heruntergeladen wird")
                gvfs.Close()
            Next
        End If

        ' The four flags are set whenever the function returns normally, whichever folder Pfad
        ' named and even when it did not exist.
        gvEX_DL_Ordner_geleert = True
        gvDV_DL_Ordner_geleert = True
        gvET_DL_Ordner_geleert = True
        gvEO_DL_Ordner_geleert = True

    End Function

    ''' <summary>
    ''' Clears the download folder for a new update. Top-level subfolders are removed with their
    ''' contents, except those taken for the four product folders. After that the files lying
    ''' directly in gvDL_Verz are deleted. The kept folders are left as they are.
    ''' </summary>
    Function Downloadverzeichnis_vor_neuem_Update_loeschen()
        ' Prüft, ob das Downloadverzeichnis existiert
        If Directory.Exists(gvDL_Verz) Then
            'if existiert
            Dim objDirInfo As New System.IO.DirectoryInfo(gvDL_Verz),
                objDirInfo_Files As System.IO.DirectoryInfo
            For Each objDirInfo_Files In objDirInfo.GetDirectories("*.*", SearchOption.TopDirectoryOnly)
                ' Folders are matched by the length of their full path only. Every subfolder whose
                ' name has 5, 7 or 9 characters, the lengths of Timer, Express or Dentvis, and
                ' Organizer, is kept.
                If Len(objDirInfo_Files.FullName) = Len(gvDL_Verz & "\Express") Or
                Len(objDirInfo_Files.FullName) = Len(gvDL_Verz & "\Dentvis") Or
                Len(objDirInfo_Files.FullName) = Len(gvDL_Verz & "\Timer") Or
                Len(objDirInfo_Files.FullName) = Len(gvDL_Verz & "\Organizer") Then
                    'Verzeichnis Express oder Dentvis auslassen und im Folgeverzeichnis doch nach * löschen
                Else
                    ' Removes the folder recursively together with all of its contents, without a
                    ' prompt.
                    My.Computer.FileSystem.DeleteDirectory(objDirInfo_Files.FullName, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Ordner '" & objDirInfo_Files.FullName & "' inkl. Inhalt gelöscht, weil neues Update heruntergeladen wird")
                    gvfs.Close()

                End If
            Next

            'de-library all files downloadet
            Dim files As String() = System.IO.Directory.GetFiles(gvDL_Verz)
            Dim fileName As String
            ' Only the files in gvDL_Verz itself are deleted here; the kept subfolders keep their
            ' files.
            For Each fileName In files
                System.IO.File.Delete(fileName)
            Next fileName

        End If

    End Function

    ''' <summary>
    ''' Runs CMD_Parameter through cmd.exe /C in a visible console and blocks the calling thread
    ''' until cmd exits. The exit code is not passed back. The parameter is handed to cmd unchanged,
    ''' so the caller must quote paths that contain spaces.
    ''' </summary>
    Function SyncShellCMD(ByVal CMD_Parameter As String)

        ' Create process info with arguments.
        Dim info As New ProcessStartInfo("cmd.exe", "/C " + CMD_Parameter)


        ' Start process and wait for exit.
        Dim proc As Process = Process.Start(info)
        proc.WaitForExit()

    End Function

    Function SyncShellCMDHidden(ByVal CMD_Parameter As String)
        ' Create process info with arguments.
        Dim info As ProcessStartInfo = New ProcessStartInfo("cmd.exe", "/C " + CMD_Parameter)
        ' UseShellExecute defaults to True in the .NET Framework, which is what lets WindowStyle
        ' hide the console window.
        info.WindowStyle = ProcessWindowStyle.Hidden

        ' Start process and wait for exit.
        Dim proc As Process = Process.Start(info)
        proc.WaitForExit()

    End Function

    ''' <summary>
    ''' Rewrites a path on a mapped network drive into UNC form by asking the Win32 WNet API for the
    ''' drive's remote name. Example: "G:\data\x" with G: mapped to \\srv\share gives
    ''' "\\srv\share\data\x". A local drive or a failed lookup returns a German error text in place
    ''' of a path, which callers have to check for.
    ''' </summary>
    Function DisplayUncPath(ByVal aLocalPath As String)
        ' >------------------------------------> Replace a MAPPED NETWORK Drive in a
        ' >------------------------------------> local path, with UNC share name
        ' chr(0) An expected drive name. For example, "G:". It must be 2 bytes.

        Dim aDriveLetter As String = aLocalPath.Substring(0, aLocalPath.IndexOf(":") + 1)
        ' A path without a colon gives IndexOf -1, so Substring(0, 0) is empty and the function
        ' returns Nothing.
        If aDriveLetter = "" Then Exit Function

        Dim aDriveInfo As New DriveInfo(aDriveLetter)
        If aDriveInfo.DriveType <> DriveType.Network Then
            Return "Netzlaufwerk von CFServerRoot kann nicht verifiziert werden"
        Else
            ' Buffers a portion of the UNC name.
            ' chr(261) This indicates the maximum buffer size, in bytes,  for the
            ' UNC name to be returned.
            ' aUncShare An expected remote name, which has the same path mapped
            ' with local drive name.

            Dim aUncShare As New StringBuilder(259)
            ' WNetGetConnection returns 0 on success and writes the remote name into the buffer,
            ' with the builder's capacity passed as the buffer length.
            Dim nRetVal As Integer = WNetGetConnection(aDriveLetter, aUncShare, aUncShare.Capacity)

            If nRetVal <> 0 Then
                Return "Netzlaufwerk von CFServerRoot kann nicht verifiziert werden"
            Else
                Return aLocalPath.Replace(aDriveLetter, aUncShare.ToString)
            End If
        End If

    End Function

    ''' <summary>
    ''' Finds the PostgreSQL server and port and then proves them with a login. The Express .con
    ''' file is read first, then DVManager.ini for the sql variant or GarnoLin.ini, and an eArchiv
    ''' entry in CfAppCfg.ini overrides the result. The server goes into Konfig.Postgreserver.Text,
    ''' and the user and password that worked go into the gvPostgres variables.
    ''' </summary>
    Function Check_Postgres() As Boolean

        If gvEX_installed Then
            Dim localPort As String
            Dim conWerte As String()
            Dim localCF_Server As String

            Try
                ' The decrypted text is split at ';' and the first two parts at '=', giving server
                ' and port, so "a=db1;b=5433" yields db1 and 5433. Too few parts, or a part
                ' without '=', throws and switches to the DVManager search.
                conWerte = QuaroZo.Commons.Cryptography.Decrypt(IO.File.ReadAllBytes(gvCFDataRoot & "\" & gvEXDataPath & "\Daten\" & gvExpressDB & ".con")).Split(";")
                localCF_Server = conWerte(0).Split("=")(1)
                localPort = conWerte(1).Split("=")(1)

                Konfig.Postgreserver.Text = localCF_Server
                gvPostgresPort = localPort
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server aus " & gvExpressDB & ".con ermittelt = " & localCF_Server)
                gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Port aus " & gvExpressDB & ".con ermittelt = " & gvPostgresPort)
                gvfs.Close()
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_Postgres: Fehler bei Lesen von " & gvExpressDB & ".con = " & ex.Message)
                gvfs.WriteLine(Now & "   Check_Postgres: Versuche aus DVManager.ini den Postgres-Server zu ermitteln...")
                gvfs.Close()
                GoTo DVManagerSuche
            End Try


            ' A successful .con read skips both the DV search and the eArchiv override and goes
            ' straight to the connection test.
            GoTo Verbindungstest
        End If
' Reached when Express is not installed or when its .con file could not be read.
DVManagerSuche:
        If gvDV_installed Then
            ' Only the "sql" variant reads DVManager.ini, and nothing is set if that file is
            ' missing. Any other variant falls back to GarnoLin.ini.
            If gvDVVariante = "sql" Then
                If System.IO.File.Exists(gvPathDVmanager) Then

                    Konfig.Postgreserver.Text = Replace(UCase(INI_Read("Standard", "Server", gvPathDVmanager)), "CFDBL://", "")
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server aus DV ermittelt = " & Konfig.Postgreserver.Text)
                    gvfs.Close()

                    If InStr(Konfig.Postgreserver.Text, ":") > 0 Then
                        gvPostgresPort = Mid$(Konfig.Postgreserver.Text, InStr(Konfig.Postgreserver.Text, ":") + 1)
                        Konfig.Postgreserver.Text = Left$(Konfig.Postgreserver.Text, InStr(Konfig.Postgreserver.Text, ":") - 1)
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server geändert auf = " & Konfig.Postgreserver.Text)
                        gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Port = " & gvPostgresPort)
                        gvfs.Close()
                    Else
                        gvPostgresPort = "5432"
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_Postgres: als Postgres-Port wird Standard genommen = " & gvPostgresPort)
                        gvfs.Close()
                    End If
                End If
            Else
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server konnte nicht aus der DVManager.ini ausgelesen werden.")
                gvfs.WriteLine(Now & "   Check_Postgres: Versuche aus GarnoLin.ini auszulesen...")
                gvfs.Close()

                If System.IO.File.Exists(Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") Then
                    Try
                        ' The values are taken as INI_Read returns them and are not checked for ""
                        ' or "?".
                        Konfig.Postgreserver.Text = INI_Read("GLOBAL", "Postgreserver", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                        gvPostgresPort = INI_Read("GLOBAL", "PostgresPort", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server aus GarnoLin.ini ermittelt = " & Konfig.Postgreserver.Text)
                        gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server aus GarnoLin.ini ermittelt = " & gvPostgresPort)
                        gvfs.Close()
                    Catch
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server konnte nicht aus DV ermittelt werden")
                        gvfs.Close()
                    End Try
                Else

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server konnte nicht aus DV ermittelt werden")
                    gvfs.Close()
                End If
            End If

        End If

        ' This runs after the DV search as well, so for eArchiv its server entry replaces whatever
        ' was found there. A missing entry shows a message, enables the server field for manual
        ' input and returns False without a connection test.
        If gvEA_installed Then

            If System.IO.File.Exists(gvPathCfAppCfg) Then
                Dim tmp As String = INI_Read("STANDARD.eArchiv", "Server", gvPathCfAppCfg)
                If tmp = "" Or tmp = "?" Then
                    MsgBox("Der Netzwerkname des Datenbankservers konnte nicht ermittelt werden!", MsgBoxStyle.OkOnly + MsgBoxStyle.MsgBoxSetForeground, "Fehler beim Ermitteln des Postgres-Servers")

                    Konfig.Postgreserver.Enabled = True
                    Return False
                End If
                Konfig.Postgreserver.Text = Replace(UCase(tmp), "CFDBL://", "")
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server aus EA ermittelt = " & Konfig.Postgreserver.Text)
                gvfs.Close()

                If InStr(Konfig.Postgreserver.Text, ":") > 0 Then
                    gvPostgresPort = Mid$(Konfig.Postgreserver.Text, InStr(Konfig.Postgreserver.Text, ":") + 1)
                    Konfig.Postgreserver.Text = Left$(Konfig.Postgreserver.Text, InStr(Konfig.Postgreserver.Text, ":") - 1)
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Server geändert auf = " & Konfig.Postgreserver.Text)
                    gvfs.WriteLine(Now & "   Check_Postgres: Postgres-Port = " & gvPostgresPort)
                    gvfs.Close()
                Else
                    gvPostgresPort = "5432"
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_Postgres: als Postgres-Port wird Standard genommen = " & gvPostgresPort)
                    gvfs.Close()
                End If

            End If

        End If

' Logs in to the postgres database and lists the user databases. The rows are not used; they only
' show that login and query both work. Pooling=false makes Close end the server session for real.
Verbindungstest:
        Dim ct As String
        Dim Cmd_verbindung = New Npgsql.NpgsqlConnection
        Dim Cmd = New Npgsql.NpgsqlCommand
        Dim Ds = New DataSet
        Dim Da As Data.Common.DbDataAdapter
        Try
            ' Timeout=15 allows 15 seconds for opening the connection.
            ct = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=CF;Database=postgres;password=<CF_PASSWORD>;Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
            Cmd_verbindung.ConnectionString = ct
            Cmd_verbindung.Open()

            Cmd.Connection = Cmd_verbindung
            Cmd.CommandType = CommandType.Text

            Ds.Tables.Clear()
            Cmd.CommandText = "select datname from pg_database where datname not like 'postgres' and datname not like 'template%' order by datname;"
            Da = New Npgsql.NpgsqlDataAdapter(Cmd)
            Da.Fill(Ds)

            Cmd_verbindung.Close()
            gvPostgresUser = "CF"
            gvPostgresPwd = "<CF_PASSWORD>"
            Return (True)
        Catch ex As Exception
            Cmd_verbindung.Close()
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_verbindung: Verbindung zur Postgres-DB ist fehlgeschlagen! Grund: " & ex.Message)
            gvfs.WriteLine(Now & "   cmd_verbindung: Versuche Postgres-Benutzer 'CF2012'...")
            gvfs.Close()

            ' The same connection object is opened again after Close, this time with the second
            ' user.
            Try
                ct = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=CF2012;Database=postgres;password=<CF2012_PASSWORD>;Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                Cmd_verbindung.ConnectionString = ct
                Cmd_verbindung.Open()

                Cmd.Connection = Cmd_verbindung
                Cmd.CommandType = CommandType.Text

                Ds.Tables.Clear()
                Cmd.CommandText = "select datname from pg_database where datname not like 'postgres' and datname not like 'template%' order by datname;"
                Da = New Npgsql.NpgsqlDataAdapter(Cmd)
                Da.Fill(Ds)

                Cmd_verbindung.Close()

                gvPostgresUser = "CF2012"
                gvPostgresPwd = "<CF2012_PASSWORD>"
                Return (True)
            Catch ex2 As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_Postgres_User: Verbindung zur Postgres-DB ist fehlgeschlagen! Grund: " & ex2.Message)
                gvfs.Close()
                ' When both logins fail, the reason is shown in the error label on Konfig as well
                ' as in the log.
                Konfig.lbl_fehler_check.Visible = True
                Konfig.lbl_fehler_check.Text = "Fehler: Verbindungsfehler zu Postgres"
                Cmd_verbindung.Close()
                Return False
            End Try

        End Try


    End Function

    ''' <summary>
    ''' Lokaler Pfad einer Freigabe dieses PCs (\\PC\Freigabe\Rest), aus den Freigaben in der
    ''' Registry. Setzt gvLocalPath, oder gvErrorGetLocalPath, wenn die Freigabe unbekannt ist.
    ''' </summary>
    Function GetLocalPathFromUNC(ByVal UNCPath As String)
        ' Starts in the error state, so every early exit below leaves gvErrorGetLocalPath True and
        ' gvLocalPath empty.
        gvErrorGetLocalPath = True
        gvLocalPath = ""
        ' Mid(…, 3) drops the leading "\\": "\\PC\Share\a\b" becomes PC, Share, a, b, and teile(1)
        ' is the share name. The PC part is not compared with this machine.
        Dim teile() As String = Split(Mid(UNCPath, 3), "\")
        If teile.Length < 2 Then Exit Function
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\LanmanServer\Shares", False)
        If key Is Nothing Then Exit Function
        ' Each share is stored as a multi-string value with lines such as "Path=D:\Data". TryCast
        ' yields Nothing when the share is unknown or the value has another type.
        Dim werte() As String = TryCast(key.GetValue(teile(1)), String())
        key.Close()
        If werte Is Nothing Then Exit Function
        For Each wert As String In werte
            If wert.StartsWith("Path=", StringComparison.OrdinalIgnoreCase) Then
                ' Example: "Path=D:\Data\" with "\\PC\Share\a\b" gives "D:\Data\a\b". If several
                ' lines start with Path=, the last one wins.
                gvLocalPath = wert.Substring(5).TrimEnd("\"c)
                For i As Integer = 2 To teile.Length - 1
                    gvLocalPath &= "\" & teile(i)
                Next
                gvErrorGetLocalPath = False
            End If
        Next
    End Function

    ''' <summary>
    ''' Setzt gvPathDVmanager so, wie Check_DV es liest: "migriert", wenn CfAppCfg.ini die
    ''' DV-Einstellungen enthält, sonst der Pfad der gefundenen DVManager.ini, sonst "".
    ''' </summary>
    Function GetPathDVmanager()
        ' Without a CfAppCfg.ini the server counts as empty. Both "?" and "" count as missing, as
        ' in the other INI checks.
        Dim DV_Server As String = If(gvPathCfAppCfg <> "", INI_Read("Standard.DV", "Server", gvPathCfAppCfg), "")
        If DV_Server <> "?" AndAlso DV_Server <> "" Then
            gvPathDVmanager = "migriert"
        ElseIf File.Exists(gvCFAppRoot & "\dentvis\DVManager.ini") Then
            gvPathDVmanager = gvCFAppRoot & "\dentvis\DVManager.ini"
        ElseIf File.Exists(gvCFServerroot & "\dentvis\DVManager.ini") Then
            gvPathDVmanager = gvCFServerroot & "\dentvis\DVManager.ini"
        Else
            gvPathDVmanager = ""
        End If
    End Function

    ''' <summary>
    ''' Servername, IP-Adresse und Forum-Ordner aus gvCFServerroot, für den Hinweis am Client.
    ''' </summary>
    Function GetServerAndForumFolder()
        ' For a UNC root the host name is its first segment ("\\srv\cf" gives srv). For a local
        ' root this computer's name is used.
        If Mid(gvCFServerroot, 1, 2) = "\\" Then
            gvServername = Split(Mid(gvCFServerroot, 3), "\")(0)
        Else
            gvServername = Environ("COMPUTERNAME")
        End If
        gvForumFolder = gvCFServerroot
        Try
            gvServerIPAdress = ""
            ' Keeps the first IPv4 address. If the host has none, the value stays "". A failed
            ' lookup stores "nicht ermittelbar".
            For Each adresse As IPAddress In Dns.GetHostAddresses(gvServername)
                If adresse.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    gvServerIPAdress = adresse.ToString
                    Exit For
                End If
            Next
        Catch ex As Exception
            gvServerIPAdress = "nicht ermittelbar"
        End Try
    End Function

    ''' <summary>
    ''' Entfernt den Schreibschutz der Datei; True, wenn das gelingt.
    ''' </summary>
    Function RemoveWriteProtection(ByVal Pfad As String) As Boolean
        Try
            ' Clears only the ReadOnly bit and keeps every other attribute. A missing file or
            ' denied access raises an exception, and the function returns False.
            File.SetAttributes(Pfad, File.GetAttributes(Pfad) And Not FileAttributes.ReadOnly)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
