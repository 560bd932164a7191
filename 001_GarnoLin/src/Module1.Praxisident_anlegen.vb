' Sets up and checks things on a Windows machine: it looks for and removes a scheduled task, reads
' the time from a network time server, compares stored dates with today's date, and creates a
' `praxisident` schema with a `customer` table in the PostgreSQL database of each installed
' product. The methods do not call each other. They read and write module-wide globals:
' installation flags, schema-exists flags, product database names, Postgres credentials, the
' current date `gvHeute`, the log path `gvLogDateiname` and its writer `gvfs`. Callers must fill
' those globals before calling `SWS_Compare` or `Create_cf_praxisident`, because neither method
' sets them.
Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Security.AccessControl
'NuGet-Update: Install-Package Windows7.DesktopIntegration -Version 2
Imports Windows7.DesktopIntegration
Imports Windows7.DesktopIntegration.WindowsAPI
Imports System.Management
Imports System.Data
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports WUApiLib
Imports Microsoft.Win32.TaskScheduler
Imports System.Diagnostics.PerformanceCounterCategory
Imports System.Threading
Imports System.Net.Sockets
Imports System.Data.Odbc
Imports System.Net
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices.marshal
Imports VB = Microsoft.VisualBasic
Imports Npgsql
Imports QuaroZo.Commons

Partial Module Module1



    ''' <summary>
    ''' Returns True for the first enabled task in the Task Scheduler root folder whose name
    ''' contains `Taskname`, ignoring case, and deletes that task in the same pass. Returns False
    ''' when no enabled task matches.
    ''' </summary>
    Public Function Check_Task(ByVal Taskname As String) As Boolean

        Dim tasks As Object = Nothing
        Dim task As Object = Nothing

        Dim iTask As Object

        ' Late-bound COM access to the Task Scheduler service. `Connect` with no arguments targets
        ' the local machine as the current user. There is no Try, so a failure to connect or
        ' delete reaches the caller as an exception.
        iTask = CreateObject("Schedule.Service")
        iTask.Connect()
        Dim iTaskFolder As Object = iTask.GetFolder("\")
        ' Only the root folder "\" is enumerated, not its subfolders. Flag 0 leaves hidden tasks
        ' out of the list.
        tasks = iTaskFolder.GetTasks(0)

        If Not (tasks.Count = 0) Then
            For Each task In tasks
                ' Case-insensitive substring test, so "backup" matches a task named
                ' "Nightly_Backup_Job". An empty `Taskname` makes `InStr` return 1, so the first
                ' enabled task of any name matches and is deleted. Disabled tasks are skipped even
                ' when their name matches.
                If (InStr(1, UCase(task.Name), UCase(Taskname), CompareMethod.Text) > 0) And (task.Enabled = True) Then
                    Check_Task = True
                    iTaskFolder.DeleteTask(task, 0)
                    Exit Function
                End If
                task = Nothing
            Next
        End If
        ' Reached when the folder is empty or no enabled task matched.
        Check_Task = False
    End Function


    ''' <summary>
    ''' Aktuell Zeit von einem TimeServer holen
    ''' </summary>
    ''' <param name="sTimeServer">e.g. 'time.nist.gov'</param>
    ''' <returns>Datum/Uhrzeit - oder MinValue bei Fehler</returns>
    Public Function AtomicTime(ByVal sTimeServer As String) As DateTime
        AtomicTime = System.DateTime.MinValue
        Try
            Dim s As String
            Dim td As New TcpClient
            ' Port 13 is the TCP daytime service, which sends one line of text. A refused or
            ' failed connection throws and ends in the Catch, which returns MinValue.
            td.Connect(sTimeServer, 13)
            Dim tr As NetworkStream = td.GetStream
            Dim c As Char
            Dim sb As New StringBuilder
            Dim b As Integer
            ' Reads one byte at a time until a carriage return (13) or end of stream (-1). The
            ' carriage return is appended before the loop test ends the loop.
            Do
                b = tr.ReadByte
                If (b = -1) Then
                    Exit Do
                End If
                ' Each byte becomes the character with the same code, so only single-byte text
                ' comes through unchanged.
                c = Convert.ToChar(b)
                sb.Append(c.ToString)
            Loop Until (b = 13)
            td.Close()
            If (sb.Length > 0) Then
                ' Only the first 11 characters are parsed, using `CDate` under the current
                ' culture. If they do not form a date, `CDate` throws and the Catch returns
                ' MinValue.
                s = Left(sb.ToString, 11)
                AtomicTime = CDate(s)
            Else
                AtomicTime = System.DateTime.MinValue
            End If
        Catch ex As Exception
            AtomicTime = System.DateTime.MinValue
        End Try
    End Function


    ''' <summary>
    ''' Returns True when the stored date for the given product code ("EX", "DV", "EA", "ET", "EO"
    ''' or "COMM") is on or after `gvHeute`. Any other code returns False.
    ''' </summary>
    Public Function SWS_Compare(ByVal Programm As String) As Boolean
        Dim achren As Integer

        SWS_Compare = False

        If Programm = "EX" Then
            ' Example: a stored date 3 days after `gvHeute` gives 3 and True; one 2 days before
            ' gives -2 and False.
            Dim days = gvsql_ex_sws.Subtract(gvHeute)
            ' Assigning the Double `TotalDays` to an Integer rounds it rather than truncating. So
            ' a date 0.4 days earlier gives -0.4, which rounds to 0 and returns True, while 0.6
            ' days earlier rounds to -1 and returns False.
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If

        If Programm = "DV" Then
            Dim days = gvsql_dv_sws.Subtract(gvHeute)
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If

        If Programm = "EA" Then
            Dim days = gvsql_ea_sws.Subtract(gvHeute)
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If

        If Programm = "ET" Then
            Dim days = gvsql_et_sws.Subtract(gvHeute)
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If

        If Programm = "EO" Then
            Dim days = gvsql_eo_sws.Subtract(gvHeute)
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If

        If Programm = "COMM" Then
            Dim days = gvsql_comm_sws.Subtract(gvHeute)
            achren = days.TotalDays
            If achren >= 0 Then
                SWS_Compare = True
            End If
        End If


    End Function

    ''' <summary>
    ''' For EX, DV and EA, creates schema praxisident and table customer in that product's database
    ''' and inserts gvPraxis_ID. A block runs only when the product is installed, its schema flag is
    ''' False and a practice ID is set. Returns False when a step failed.
    ''' </summary>
    Public Function Create_cf_praxisident() As Boolean
        ' One connection, command, DataSet and adapter variable are shared by all three product
        ' blocks and reused for each step.
        Dim conn As New NpgsqlConnection()
        Dim com As New NpgsqlCommand
        Dim ds As New DataSet
        Dim da As Data.Common.DbDataAdapter
        Dim constr As String
        ' Starts as True. Every failing step sets it to False, but most failures let the remaining
        ' steps and blocks still run, so False can be returned even after later steps succeeded.
        Create_cf_praxisident = True

        If (gvEX_installed = True) And (gvSchema_Ex_existiert = False) And (gvPraxis_ID <> "") Then

            Try  ' Versuch, das Schema 'praxisident' anzulegen
                ' Each log entry opens the file for appending, writes one line and closes it, so
                ' the log file stays closed between steps.
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, das Schema '" & gvExpressDB & ".praxisident' anzulegen")
                gvfs.Close()

                ' The server comes from the `Postgreserver` text box on `Konfig`, and the database
                ' here is `gvExpressDB`. Pooling is off, so `Close` really ends the session.
                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvExpressDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text
                ' The user name is quoted as an identifier with any embedded double quote doubled.
                ' For example, `a"b` becomes `"a""b"`.
                com.CommandText = "CREATE SCHEMA praxisident AUTHORIZATION """ & Replace(gvPostgresUser, """", """""") & """;"
                da = New NpgsqlDataAdapter(com)
                ' `Fill` is used only to execute the DDL. The statement returns no rows, so `ds`
                ' gains no data.
                da.Fill(ds)
                ' Closed here so the shared connection can be given a new connection string and
                ' reopened by the next step.
                conn.Close()
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvExpressDB & ".praxisident' angelegt")
                gvfs.Close()
            Catch ex As Exception
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvExpressDB & ".praxisident' konnte nicht angelegt werden")
                gvfs.Close()
                conn.Close()
                ' The empty branches mean "carry on". This failure ends the function only when
                ' neither DV nor EA is installed. Otherwise the table step below still runs, for instance
                ' when the schema already existed.
                If gvDV_installed = True Then
                ElseIf gvEA_installed = True Then
                Else
                    Return False
                End If

            End Try

            ' Empties the shared DataSet before the next step reuses it.
            ds.Clear()

            ' Table creation and insert share one Try. If the table already exists, CREATE fails
            ' and the insert is skipped, so the practice ID is not added to an existing table.
            Try  ' Versuch, die Tabelle 'customer' anzulegen
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, die Tabelle 'customer' anzulegen")
                gvfs.Close()

                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvExpressDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text

                ' Two statements run in one command: create the table, then hand its ownership to
                ' the same user. The column holds at most 9 characters, so a 10-character
                ' `gvPraxis_ID` makes PostgreSQL reject the insert below and lands in the Catch.
                com.CommandText = "CREATE TABLE praxisident.customer (customer_id character varying(9)) WITH (OIDS=FALSE); ALTER TABLE praxisident.customer OWNER TO """ & Replace(gvPostgresUser, """", """""") & """;"


                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle angelegt")
                gvfs.Close()

                ds.Clear()

                com.CommandText = "insert into praxisident.customer (customer_id) values (@customer_id);"
                ' Cleared first because the command object is shared, so the insert carries only
                ' its own parameter.
                com.Parameters.Clear()
                com.Parameters.AddWithValue("@customer_id", gvPraxis_ID)

                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Praxis-ID eingetragen")
                gvfs.Close()

                conn.Close()

            Catch ex As Exception
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle 'customer' konnte nicht angelegt oder Praxis-ID eingefügt werden")
                gvfs.Close()
                conn.Close()
                ' As with the schema step, a failure here lets the function continue when DV or EA
                ' is still to be handled.
                If gvDV_installed = True Then
                ElseIf gvEA_installed = True Then
                Else
                    Return False
                End If

            End Try

        End If

        ' Unlike the EX and EA blocks, DV also requires `gvDVVariante` to be "sql". Otherwise this
        ' block is skipped, and the result stays whatever the EX block left.
        If (gvDV_installed = True) And (gvSchema_DV_existiert = False) And (gvPraxis_ID <> "") And gvDVVariante = "sql" Then

            Try  ' Versuch, das Schema 'praxisident' anzulegen
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, das Schema '" & gvDVDB & ".praxisident' anzulegen")
                gvfs.Close()

                ' Same steps as the EX block, but against the `gvDVDB` database.
                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvDVDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text
                com.CommandText = "CREATE SCHEMA praxisident AUTHORIZATION """ & Replace(gvPostgresUser, """", """""") & """;"
                da = New NpgsqlDataAdapter(com)
                da.Fill(ds)
                conn.Close()
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvDVDB & ".praxisident' angelegt")
                gvfs.Close()
            Catch ex As Exception
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvDVDB & ".praxisident' konnte nicht angelegt werden")
                gvfs.Close()
                conn.Close()
                ' Only EA follows this block, so a DV schema failure ends the function early
                ' unless EA is installed.
                If gvEA_installed = True Then
                Else
                    Return False
                End If

            End Try

            ds.Clear()

            Try  ' Versuch, die Tabelle 'customer' anzulegen
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, die Tabelle 'customer' anzulegen")
                gvfs.Close()

                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvDVDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text

                com.CommandText = "CREATE TABLE praxisident.customer (customer_id character varying(9)) WITH (OIDS=FALSE); ALTER TABLE praxisident.customer OWNER TO """ & Replace(gvPostgresUser, """", """""") & """;"


                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle angelegt")
                gvfs.Close()

                ds.Clear()

                com.CommandText = "insert into praxisident.customer (customer_id) values (@customer_id);"
                com.Parameters.Clear()
                com.Parameters.AddWithValue("@customer_id", gvPraxis_ID)

                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Praxis-ID eingetragen")
                gvfs.Close()

                conn.Close()

            Catch ex As Exception
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle 'customer' konnte nicht angelegt oder Praxis-ID eingefügt werden")
                gvfs.Close()
                conn.Close()
                ' Same rule as the schema step: stop with False unless the EA block is still to
                ' run.
                If gvEA_installed = True Then
                Else
                    Return False
                End If

            End Try

        End If

        ' The last block has no early return. Both of its steps always run once the condition
        ' holds, and any failure only sets the result to False.
        If (gvEA_installed = True) And (gvSchema_EA_existiert = False) And (gvPraxis_ID <> "") Then

            Try  ' Versuch, das Schema 'praxisident' anzulegen
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, das Schema '" & gvEADB & ".praxisident' anzulegen")
                gvfs.Close()

                ' Same steps again, against the `gvEADB` database.
                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvEADB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text
                com.CommandText = "CREATE SCHEMA praxisident AUTHORIZATION """ & Replace(gvPostgresUser, """", """""") & """;"
                da = New NpgsqlDataAdapter(com)
                da.Fill(ds)
                conn.Close()
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvEADB & ".praxisident' angelegt")
                gvfs.Close()
            Catch ex As Exception
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Schema '" & gvEADB & ".praxisident' konnte nicht angelegt werden")
                gvfs.Close()
                ' A failed schema step here, for instance because the schema already exists, does
                ' not skip the table step below.
                conn.Close()
            End Try

            ds.Clear()

            Try  ' Versuch, die Tabelle 'customer' anzulegen
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Versuche, die Tabelle 'customer' anzulegen")
                gvfs.Close()

                constr = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvEADB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                conn.ConnectionString = constr
                conn.Open()
                com.Connection = conn
                com.CommandType = CommandType.Text

                com.CommandText = "CREATE TABLE praxisident.customer (customer_id character varying(9)) WITH (OIDS=FALSE); ALTER TABLE praxisident.customer OWNER TO """ & Replace(gvPostgresUser, """", """""") & """;"


                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle angelegt")
                gvfs.Close()

                ds.Clear()

                com.CommandText = "insert into praxisident.customer (customer_id) values (@customer_id);"
                com.Parameters.Clear()
                com.Parameters.AddWithValue("@customer_id", gvPraxis_ID)

                da = New NpgsqlDataAdapter(com)

                da.Fill(ds)
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Praxis-ID eingetragen")
                gvfs.Close()

                conn.Close()

            Catch ex As Exception
                ' Nothing follows this block, so the function ends after this and returns False.
                Create_cf_praxisident = False
                gvfs = System.IO.File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Create_cf_praxisident: Tabelle 'customer' konnte nicht angelegt oder Praxis-ID eingefügt werden")
                gvfs.Close()
                conn.Close()
            End Try

        End If
    End Function


End Module
