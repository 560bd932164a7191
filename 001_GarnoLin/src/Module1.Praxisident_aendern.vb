' Drops the praxisident schema from, or writes the practice ID into, up to three PostgreSQL
' databases named by the globals gvExpressDB, gvDVDB and gvEADB. Both functions run the same three
' guarded steps in that fixed order. Each step points the one connection cn at its database, runs
' a single statement through a data adapter, closes the connection and appends a line to the log
' file in gvLogDateiname. The gv..._installed flags, the gvSchema_..._existiert flags and, for the
' DV database, gvDVVariante = "sql" decide which steps run. A failed step is logged, and the
' function then goes on to later steps only if a later flag is set.
Option Infer Off
Option Explicit On

Imports System.Security.AccessControl
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path

Imports System.Threading
Imports System.Text

Imports Microsoft.Win32
Imports Npgsql
Imports Microsoft.Win32.TaskScheduler

Imports System.Management

Imports System.Runtime.InteropServices

Imports System.Globalization.CultureInfo

Imports CareProvider_Lizenz635
Imports CareProvider_Lizenz6502

Imports System.Data.OleDb
Imports System.Runtime.CompilerServices
Imports QuaroZo.Commons
Imports Windows7.DesktopIntegration


Partial Module Module1

    '****************************************************
    Function Delete_cf_praxisident() As Boolean

        ' One connection object serves all three steps. Each step sets a new ConnectionString only
        ' after the previous step has closed it, and the connection string cannot be changed while
        ' the connection is open.
        Dim cn As NpgsqlConnection = New NpgsqlConnection
        Dim da As Npgsql.NpgsqlDataAdapter
        Dim sqlcommand As NpgsqlCommand
        Dim sqlCommandText As String
        Dim connstring As String
        ' The adapter fills this DataSet. It serves only as a target for Fill, because the
        ' statements here return no rows.
        Dim testds As New DataSet
        sqlcommand = New NpgsqlCommand
        ' The result starts as True and becomes False as soon as any step fails. A later step that
        ' succeeds does not reset it, so one failure is enough for False.
        Delete_cf_praxisident = True
        '02.11.2022
        'Schema Praxisident löschen, wenn SoftM als erste Lizenz in einem Programm von QuaroZo installiert wurde
        'In der PG-DB von Express
        If gvEX_installed And gvSchema_Ex_existiert = True Then

            ' Any exception from opening the log, connecting or dropping the schema is handled in
            ' the Catch block below.
            Try

                ' The log is opened in append mode, written and closed for each message, so the
                ' file is never held open between statements.
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Versuche, das Schema '" & gvExpressDB & ".praxisident' zu löschen, da QuaroZo Lizenz")
                gvfs.Close()

                ' With Pooling=false, every Open makes a new physical connection and every Close
                ' really disconnects. Timeout=15 limits how long the connection attempt may take.
                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvExpressDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                ' CASCADE also drops every table and other object inside the schema, together with
                ' objects in other schemas that depend on them.
                sqlCommandText = "drop schema praxisident cascade;"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                ' Fill is used here only to execute the statement; it does not read any data.
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "delete_cf_praxisident: Schema '" & gvExpressDB & ".praxisident' gelöscht")
                gvfs.Close()


            Catch ex As Exception

                ' Close is also called on this path, so the next step can reuse cn with another
                ' connection string.
                Delete_cf_praxisident = False
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "delete_cf_praxisident: Schema '" & gvExpressDB & ".praxisident' konnte nicht gelöscht werden")
                gvfs.Close()

                cn.Close()

                ' Exit Try jumps past End Try, so testds.Clear() and the DV and EA steps still
                ' run. Exit Function skips them. Without either flag, the later steps could not
                ' run anyway, because their conditions need those flags.
                If gvDV_installed = True Then
                    Exit Try
                ElseIf gvEA_installed = True Then
                    Exit Try
                Else
                    Exit Function
                End If

            End Try

            ' Reached after success, or after a failure that took Exit Try. It resets the shared
            ' DataSet before the next step fills it.
            testds.Clear()

        End If

        '09.11.2022
        'Schema praxisident löschen, wenn MedDV als erste Lizenz in einem Programm von QuaroZo installiert wurde

        'In der PG-DB von DV
        If gvDV_installed And gvSchema_DV_existiert = True And gvDVVariante = "sql" Then

            ' This step is the same as the one above, but it targets gvDVDB. It runs only when
            ' gvDVVariante is exactly "sql", and that string comparison is case-sensitive.
            Try
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Versuche, das Schema '" & gvDVDB & ".praxisident' löschen, da QuaroZo Lizenz")
                gvfs.Close()

                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvDVDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                sqlCommandText = "drop schema praxisident cascade;"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Schema '" & gvDVDB & ".praxisident' gelöscht")
                gvfs.Close()


            Catch ex As Exception

                Delete_cf_praxisident = False
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Schema '" & gvDVDB & ".praxisident' konnte nicht gelöscht werden")
                gvfs.Close()
                cn.Close()

                ' After a DV failure, only the EA step is left, so the choice rests on
                ' gvEA_installed alone.
                If gvEA_installed = True Then
                    Exit Try
                Else
                    Exit Function
                End If

            End Try

            ' The DataSet is reset for the EA step, just as after the first step.
            testds.Clear()

        End If

        '02.10.2023
        'Schema praxisident löschen, wenn medEAccounting als erste Lizenz in einem Programm von QuaroZo installiert wurde

        'In der PG-DB von medEAccounting und medOeX
        If gvEA_installed And gvSchema_EA_existiert = True Then

            ' The last step targets gvEADB. It has no later step, so any failure leaves the
            ' function at once.
            Try

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Versuche, das Schema '" & gvEADB & ".praxisident' löschen, da QuaroZo Lizenz")
                gvfs.Close()

                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvEADB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                sqlCommandText = "drop schema praxisident cascade;"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Schema '" & gvEADB & ".praxisident' gelöscht")
                gvfs.Close()


            Catch ex As Exception

                Delete_cf_praxisident = False
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Delete_cf_praxisident: Schema '" & gvEADB & ".praxisident' konnte nicht gelöscht werden")
                gvfs.Close()
                cn.Close()
                ' Exit Function skips the testds.Clear() call below. The result stays False.
                Exit Function

            End Try

            testds.Clear()

        End If

    End Function
    '****************************************************************************************
    Function Update_cf_praxisident()

        ' The setup is the same as in Delete_cf_praxisident. Each step here also needs a non-empty
        ' gvPraxis_ID, so an empty ID skips all three databases.
        Dim cn As NpgsqlConnection = New NpgsqlConnection
        Dim da As Npgsql.NpgsqlDataAdapter
        Dim sqlcommand As NpgsqlCommand
        Dim sqlCommandText As String
        Dim connstring As String
        Dim testds As New DataSet
        sqlcommand = New NpgsqlCommand

        '25.10.2022
        'Praxis_ID in PG-Tabelle eintragen, wenn SoftM als erste Lizenz in einem Programm von QuaroZo installiert wurde
        'In der PG-DB von Express
        'MySQL-DB gibt es nur bei VISTAcheck & CarePro
        If gvEX_installed And gvSchema_Ex_existiert = True And gvPraxis_ID <> "" Then

            ' Failures here are logged, but no result is set to report them. The outcome is
            ' visible only in the log file.
            Try
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Versuche, die richtige Praxis-ID aus der MySQL-DB in die Express-DB zu schreiben")
                gvfs.Close()

                ' The connection settings are the same as in the drop steps. Only the database
                ' name selects the target.
                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvExpressDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                ' Single quotes in the ID are doubled for the SQL literal. For example, the ID O'B
                ' becomes the literal 'O''B'. The statement has no WHERE clause, so every row in
                ' praxisident.customer gets this customer_id.
                sqlCommandText = "update praxisident.customer set customer_id = '" & Replace(gvPraxis_ID, "'", "''") & "';"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                ' Fill runs the UPDATE. The statement returns no rows, so testds stays empty, and
                ' this function never clears it.
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID '" & gvPraxis_ID & "' in Express eingetragen")
                gvfs.Close()


            Catch ex As Exception

                ' The exception text is not logged. Only a fixed message naming the target
                ' database is written.
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID konnte nicht in Express geändert werden")
                gvfs.Close()
                cn.Close()

                ' The branching is the same as in the drop routine: go on to the DV and EA steps
                ' when either product flag is set, and otherwise stop.
                If gvDV_installed = True Then
                    Exit Try
                ElseIf gvEA_installed = True Then
                    Exit Try
                Else
                    Exit Function
                End If

            End Try

        End If

        '09.11.2022
        'Praxis_ID in PG-Tabelle eintragen, wenn MedDV als erste Lizenz in einem Programm von QuaroZo installiert wurde

        'In der PG-DB von DV
        If gvDV_installed And gvSchema_DV_existiert = True And gvPraxis_ID <> "" And gvDVVariante = "sql" Then

            ' This step writes the same ID into gvDVDB. It has the same gvDVVariante = "sql"
            ' condition as the DV drop step.
            Try
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Versuche, die richtige Praxis-ID aus der MySQL-DB in die DV-DB zu schreiben")
                gvfs.Close()

                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvDVDB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                ' This is the same quoted, table-wide UPDATE as in the first step, now run against
                ' the DV database.
                sqlCommandText = "update praxisident.customer set customer_id = '" & Replace(gvPraxis_ID, "'", "''") & "';"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID '" & gvPraxis_ID & "' in DV eingetragen")
                gvfs.Close()


            Catch ex As Exception

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID konnte nicht in DV geändert werden")
                gvfs.Close()
                cn.Close()

                ' If the DV update fails, the function goes on only when the EA step could still
                ' run.
                If gvEA_installed = True Then
                    Exit Try
                Else
                    Exit Function
                End If

            End Try

        End If

        '02.10.2023
        'Praxis_ID in PG-Tabelle eintragen, wenn medEAccounting als erste Lizenz in einem Programm von QuaroZo installiert wurde
        If gvEA_installed And gvSchema_EA_existiert = True And gvPraxis_ID <> "" Then

            ' This is the last update step, against gvEADB. Unlike the DV step, it does not check
            ' gvDVVariante.
            Try
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Versuche, die richtige Praxis-ID aus der MySQL-DB in die EA-DB zu schreiben")
                gvfs.Close()

                connstring = "Server=" & Konfig.Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & gvEADB & ";password=" & gvPostgresPwd & ";Pooling=false;MinPoolSize=1;MaxPoolSize=20;Encoding=UTF8;Timeout=15;SslMode=Disable"
                cn.ConnectionString = connstring
                cn.Open()  'öffnet DB-Connection
                'erzeuge SQL-Kommando
                sqlcommand.Connection = cn
                sqlcommand.CommandType = CommandType.Text
                ' The text is built the same way as in the other steps, so every database gets the
                ' identical customer_id value.
                sqlCommandText = "update praxisident.customer set customer_id = '" & Replace(gvPraxis_ID, "'", "''") & "';"
                sqlcommand.CommandText = sqlCommandText

                'Dateifüllung
                da = New Npgsql.NpgsqlDataAdapter(sqlcommand)
                da.Fill(testds)

                'Schließe DB-Connection
                cn.Close()

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID '" & gvPraxis_ID & "' in EA eingetragen")
                gvfs.Close()


            Catch ex As Exception

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " & "Update_cf_praxisident: Praxis-ID konnte nicht in EA geändert werden")
                gvfs.Close()
                cn.Close()
                ' A failure in this final step only ends the function. No further steps depend on
                ' it.
                Exit Function

            End Try

        End If

    End Function
    '*******************************************************


End Module
