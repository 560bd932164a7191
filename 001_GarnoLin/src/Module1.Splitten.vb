' Parses the separator-delimited strings the program receives into module-level state. Records are
' separated by "?S?" and fields by "???", and callers pass the column position of each field they
' want, with -1 meaning the field is not present. Splitten_cfsetups turns many records into rows
' of the setup table, deleting server-side files where a record is flagged. Splitten reads only
' the first record into the gvsql_* globals and appends download rows to the downloads table.
' Compare_Version decides whether a database version is newer than an installed one,
' UmlauteErsetzen percent-encodes text for URLs, and the remaining helpers check folder
' containment, reorder a date string and create folders, logging failures to gvLogDateiname.
Imports System.IO
Imports System.Management
Imports System.Data.OleDb
Imports System.Text
Imports System.Environment
Imports System.Security.AccessControl
Imports System.Threading

Imports Npgsql
Imports Microsoft.Win32.TaskScheduler

Imports Windows7
Imports Windows7.DesktopIntegration
Imports Windows7.DesktopIntegration.WindowsAPI

Partial Module Module1



    ''' <summary>
    ''' Rebuilds gvDT_Downloads_cfsetups from Source. Each record either deletes a file on the
    ''' server or adds one row with file, version, web path, size, assignment, comparison mode and
    ''' resolved server folder. A record is used only when the file, version, web path and
    ''' delete-flag indices are all given. The other indices are read without a check, so they must
    ''' be valid for every record. No result is assigned.
    ''' </summary>
    Function Splitten_cfsetups(Source As String, Optional Spalte_Datei As Integer = -1, Optional Spalte_Version As Integer = -1, _
                    Optional Spalte_PfadWebserver As Integer = -1, Optional Spalte_FileSize As Integer = -1, _
                    Optional Spalte_Server As Integer = -1, Optional Spalte_Zuordnung As Integer = -1, _
                    Optional Spalte_Versionsvergleich As Integer = -1, Optional Spalte_DeleteFileOnServer As Integer = -1)

        ' a2 holds the resolved server folder for the current record. Every branch of the chain
        ' below assigns it, so no value carries over from one record to the next.
        Dim a2 As String = "" ' PfadServer
        Dim i As Integer = 0

        ' Clearing first means each call replaces the table's contents instead of adding to them.
        gvDT_Downloads_cfsetups.Clear()

        Dim SourceArr() = Split(Source, "?S?")
        ' The upper bound Count - 2 drops the last piece, which is whatever follows the final
        ' "?S?", so input is expected to end with that separator. Example: "r1?S?r2?S?" splits
        ' into "r1", "r2" and "", and only the first two are read.
        For i = 0 To SourceArr.Count - 2
            Dim RowArr() = Split(SourceArr(i), "???")
            If Spalte_Datei <> -1 And Spalte_Version <> -1 And Spalte_PfadWebserver <> -1 And Spalte_DeleteFileOnServer <> -1 Then
                ' Server
                If InStr(UCase(RowArr(Spalte_Server)), "%CFSERVERROOT%") > 0 And Directory.Exists(gvCFServerroot) Then
                    ' The placeholder is matched ignoring case, but the remainder comes from the
                    ' upper-cased field. With gvCFServerroot "C:\CF", the field
                    ' "%cfserverroot%\Setup" becomes "C:\CF\SETUP". Only the root's existence is
                    ' checked, not the combined path. Placeholders are tried in the order server,
                    ' app, data, and the first one present whose root exists wins.
                    a2 = gvCFServerroot & Replace(UCase(RowArr(Spalte_Server)), "%CFSERVERROOT%", "", 1, , CompareMethod.Text)
                ElseIf InStr(UCase(RowArr(Spalte_Server)), "%CFAPPROOT%") > 0 And Directory.Exists(gvCFAppRoot) Then
                    a2 = gvCFAppRoot & Replace(UCase(RowArr(Spalte_Server)), "%CFAPPROOT%", "", 1, , CompareMethod.Text)
                ElseIf InStr(UCase(RowArr(Spalte_Server)), "%CFDATAROOT%") > 0 And Directory.Exists(gvCFDataRoot) Then
                    a2 = gvCFDataRoot & Replace(UCase(RowArr(Spalte_Server)), "%CFDATAROOT%", "", 1, , CompareMethod.Text)
                ElseIf Directory.Exists(RowArr(Spalte_Server)) Then
                    ' Without a placeholder, the field is used as given if that folder exists.
                    ' Otherwise a2 is empty, which later blocks deletion and is stored as an empty
                    ' server path.
                    a2 = RowArr(Spalte_Server)
                Else
                    a2 = ""
                End If

                ' "x" in the delete column marks a file for removal, and such records add no row
                ' to the table. The comparison is case-sensitive.
                If RowArr(Spalte_DeleteFileOnServer) = "x" Then
                    ' Deletion needs three things: a resolved folder, a name that stays strictly
                    ' inside that folder after path resolution, and an existing file. A name like
                    ' "..\other.exe" fails LiegtImOrdner and is skipped without logging.
                    If a2 <> "" AndAlso LiegtImOrdner(a2, RowArr(Spalte_Datei)) AndAlso File.Exists(a2 & "\" & RowArr(Spalte_Datei)) Then
                        Try
                            File.Delete(a2 & "\" & RowArr(Spalte_Datei))
                            ' Success and failure are both appended to the log with a timestamp.
                            ' The writer is opened and closed per message, so the file is not held
                            ' open between records. Errors are logged, not rethrown, so the loop
                            ' continues with the next record.
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   " + "Splitten_cfsetups: Die Datei '" & a2 & "\" & RowArr(Spalte_Datei) & "' wurde gelöscht!")
                            gvfs.Close()
                        Catch ex As Exception
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   " + "Splitten_cfsetups: Fehler beim Löschvorgang: " & ex.Message)
                            gvfs.Close()
                        End Try
                    End If

                Else
                    ' gvDR_cfsetups is module-level and gets a fresh row per record. It only
                    ' matters until the row is added to the table below.
                    gvDR_cfsetups = gvDT_Downloads_cfsetups.NewRow()
                    ' Datei
                    If UCase(RowArr(Spalte_Datei)) = "CFDBBACKUP.ZIP" Then
                        ' Only the stored file name is swapped. PfadWeb below is still built from
                        ' the original name in the record.
                        gvDR_cfsetups.Item("Datei") = "CF.DbTools.OfflineUpdate.zip"
                    Else
                        gvDR_cfsetups.Item("Datei") = RowArr(Spalte_Datei)
                    End If

                    ' Version 
                    gvDR_cfsetups.Item("Version") = RowArr(Spalte_Version)

                    ' PfadWebserver
                    gvDR_cfsetups.Item("PfadWeb") = RowArr(Spalte_PfadWebserver) & "/" & RowArr(Spalte_Datei)

                    ' FileSize
                    gvDR_cfsetups.Item("FileSize") = RowArr(Spalte_FileSize)

                    ' Zuordnung
                    gvDR_cfsetups.Item("Zuordnung") = RowArr(Spalte_Zuordnung)

                    ' Versionsvergleich
                    gvDR_cfsetups.Item("Versionsvergleich") = RowArr(Spalte_Versionsvergleich)

                    ' PfadServer
                    gvDR_cfsetups.Item("PfadServer") = a2
                    ' jetzt die ermittelten Werte in die Tabelle eintragen
                    gvDT_Downloads_cfsetups.Rows.Add(gvDR_cfsetups)

                End If

            End If
        Next i
    End Function


    ''' <summary>
    ''' Reads only the first record of Source, because the loop runs from 0 to 0, and copies
    ''' requested fields into module-level gvsql_* variables. Fields whose index is -1 leave their
    ''' global untouched. Download columns add rows to gvDT_Downloads, one per link. The table is
    ''' not cleared here, so rows from earlier calls stay unless the caller clears it.
    ''' </summary>
    Function Splitten(Source As String, Optional Spalte_praxis As Integer = -1, Optional Spalte_ort As Integer = -1, _
                    Optional Spalte_ex_variante As Integer = -1, Optional Spalte_ex_version As Integer = -1, _
                    Optional Spalte_ex_download As Integer = -1, Optional Spalte_ex_download_aktiv As Integer = -1, _
                    Optional Spalte_dv_version As Integer = -1, Optional Spalte_dv_download As Integer = -1, _
                    Optional Spalte_dv_download_aktiv As Integer = -1, Optional Spalte_ea_version As Integer = -1, _
                    Optional Spalte_ea_download As Integer = -1, Optional Spalte_ea_download_aktiv As Integer = -1, _
                    Optional Spalte_et_version As Integer = -1, Optional Spalte_et_download As Integer = -1, _
                    Optional Spalte_et_download_aktiv As Integer = -1, Optional Spalte_eo_version As Integer = -1, _
                    Optional Spalte_eo_download As Integer = -1, Optional Spalte_eo_download_aktiv As Integer = -1, _
                    Optional Spalte_dl_mgr_version As Integer = -1, Optional Spalte_dl_mgr_download As Integer = -1, _
                    Optional Spalte_dl_mgr_download_aktiv As Integer = -1, Optional Spalte_ex_sws As Integer = -1, _
                    Optional Spalte_dv_sws As Integer = -1, Optional Spalte_ea_sws As Integer = -1, _
                    Optional Spalte_et_sws As Integer = -1, Optional Spalte_eo_sws As Integer = -1, _
                    Optional Spalte_hostname_dlmgr As Integer = -1, Optional Spalte_comm_sws As Integer = -1)
        Dim i As Integer = 0

        Dim SourceArr() = Split(Source, "?S?")
        For i = 0 To 0
            Dim RowArr() = Split(SourceArr(i), "???")

            If Spalte_praxis <> -1 Then
                gvsql_praxis = RowArr(Spalte_praxis)
            End If

            If Spalte_ort <> -1 Then
                gvsql_ort = RowArr(Spalte_ort)
            End If

            If Spalte_ex_variante <> -1 Then
                gvsql_ex_variante = RowArr(Spalte_ex_variante)
            End If

            If Spalte_ex_version <> -1 Then
                gvsql_ex_version = RowArr(Spalte_ex_version)
            End If

            If Spalte_ex_download <> -1 Then
                ' A ";" in the field means a list of links, and each link becomes its own row. A
                ' field without ";" always produces exactly one row, even when it is empty.
                If InStr(RowArr(Spalte_ex_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_ex_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        ' PDF links are sorted by name, and every comparison ignores case. Names
                        ' with "OE" or "DE" but without "Anschreiben" go to a subfolder. Names
                        ' with "Anschreiben" are kept only when gvsql_ex_variante fits: "oex" for
                        ' "OE", "dex" for "DE", or "mex" for both. Other PDFs are dropped, and a
                        ' name with both "OE" and "DE" takes the first matching branch. Example:
                        ' "info_DE.pdf" goes to the ZA folder, while "Anschreiben_OE.pdf" with
                        ' variant "dex" is dropped.
                        If UCase(Right(Module1.GetFileNameFromURL(a2(j)), 3)) = "PDF" Then
                            If InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "OE", CompareMethod.Text) <> 0 And InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "Anschreiben", CompareMethod.Text) = 0 Then
                                gvDR = gvDT_Downloads.NewRow()
                                gvDR.Item("Programm") = "Express"
                                gvDR.Item("Link") = a2(j)
                                ' Notices without "Anschreiben" are filed below the program
                                ' folder, in "Rundschreiben-KFO" for "OE" names and
                                ' "Rundschreiben-ZA" for "DE" names.
                                gvDR.Item("File") = gvDL_Verz & "\Express\Rundschreiben-KFO".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                                gvDT_Downloads.Rows.Add(gvDR)
                            ElseIf InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "DE", CompareMethod.Text) <> 0 And InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "Anschreiben", CompareMethod.Text) = 0 Then
                                gvDR = gvDT_Downloads.NewRow()
                                gvDR.Item("Programm") = "Express"
                                gvDR.Item("Link") = a2(j)
                                gvDR.Item("File") = gvDL_Verz & "\Express\Rundschreiben-ZA".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                                gvDT_Downloads.Rows.Add(gvDR)
                            ElseIf InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "OE", CompareMethod.Text) <> 0 And InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "Anschreiben", CompareMethod.Text) <> 0 And (gvsql_ex_variante = "oex" Or gvsql_ex_variante = "mex") Then
                                gvDR = gvDT_Downloads.NewRow()
                                gvDR.Item("Programm") = "Express"
                                gvDR.Item("Link") = a2(j)
                                gvDR.Item("File") = gvDL_Verz & "\Express".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                                gvDT_Downloads.Rows.Add(gvDR)
                            ElseIf InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "DE", CompareMethod.Text) <> 0 And InStr(UCase(Module1.GetFileNameFromURL(a2(j))), "Anschreiben", CompareMethod.Text) <> 0 And (gvsql_ex_variante = "dex" Or gvsql_ex_variante = "mex") Then
                                gvDR = gvDT_Downloads.NewRow()
                                gvDR.Item("Programm") = "Express"
                                gvDR.Item("Link") = a2(j)
                                gvDR.Item("File") = gvDL_Verz & "\Express".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                                gvDT_Downloads.Rows.Add(gvDR)
                            End If
                        Else
                            ' Links that are not PDFs are always taken, with no name or variant
                            ' checks.
                            gvDR = gvDT_Downloads.NewRow()
                            gvDR.Item("Programm") = "Express"
                            gvDR.Item("Link") = a2(j)
                            gvDR.Item("File") = gvDL_Verz & "\Express".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                            gvDT_Downloads.Rows.Add(gvDR)
                        End If
                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "Express"
                    gvDR.Item("Link") = RowArr(Spalte_ex_download)
                    gvDR.Item("File") = gvDL_Verz & "\Express".TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_ex_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_ex_download_aktiv <> -1 Then
                ' The "aktiv" fields are copied as raw strings, and nothing here interprets them.
                gvsql_ex_dl_aktiv = RowArr(Spalte_ex_download_aktiv)
            End If

            If Spalte_dv_version <> -1 Then
                gvsql_dv_version = RowArr(Spalte_dv_version)
            End If

            ' This program's column, and each later download column, uses the same list-or-single
            ' handling but with no filtering: every link is added under its fixed program label.
            If Spalte_dv_download <> -1 Then
                If InStr(RowArr(Spalte_dv_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_dv_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        gvDR = gvDT_Downloads.NewRow()
                        gvDR.Item("Programm") = "Dentvis"
                        gvDR.Item("Link") = a2(j)
                        gvDR.Item("File") = gvDL_Verz & "\Dentvis".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                        gvDT_Downloads.Rows.Add(gvDR)

                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "Dentvis"
                    gvDR.Item("Link") = RowArr(Spalte_dv_download)
                    gvDR.Item("File") = gvDL_Verz & "\Dentvis".TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_dv_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_dv_download_aktiv <> -1 Then
                gvsql_dv_dl_aktiv = RowArr(Spalte_dv_download_aktiv)
            End If

            If Spalte_ea_version <> -1 Then
                gvsql_ea_version = RowArr(Spalte_ea_version)
            End If

            If Spalte_ea_download <> -1 Then
                If InStr(RowArr(Spalte_ea_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_ea_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        gvDR = gvDT_Downloads.NewRow()
                        gvDR.Item("Programm") = "eArchiv"
                        gvDR.Item("Link") = a2(j)
                        gvDR.Item("File") = gvDL_Verz & "\eArchiv".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                        gvDT_Downloads.Rows.Add(gvDR)
                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "eArchiv"
                    gvDR.Item("Link") = RowArr(Spalte_ea_download)
                    gvDR.Item("File") = gvDL_Verz & "\eArchiv".TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_ea_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_ea_download_aktiv <> -1 Then
                gvsql_ea_dl_aktiv = RowArr(Spalte_ea_download_aktiv)
            End If

            If Spalte_et_version <> -1 Then
                gvsql_et_version = RowArr(Spalte_et_version)
            End If

            If Spalte_et_download <> -1 Then
                If InStr(RowArr(Spalte_et_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_et_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        gvDR = gvDT_Downloads.NewRow()
                        gvDR.Item("Programm") = "Timer"
                        gvDR.Item("Link") = a2(j)
                        gvDR.Item("File") = gvDL_Verz & "\Timer".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                        gvDT_Downloads.Rows.Add(gvDR)
                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "Timer"
                    gvDR.Item("Link") = RowArr(Spalte_et_download)
                    gvDR.Item("File") = gvDL_Verz & "\Timer".TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_et_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_et_download_aktiv <> -1 Then
                gvsql_et_dl_aktiv = RowArr(Spalte_et_download_aktiv)
            End If

            If Spalte_eo_version <> -1 Then
                gvsql_eo_version = RowArr(Spalte_eo_version)
            End If

            If Spalte_eo_download <> -1 Then
                If InStr(RowArr(Spalte_eo_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_eo_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        gvDR = gvDT_Downloads.NewRow()
                        gvDR.Item("Programm") = "Organizer"
                        gvDR.Item("Link") = a2(j)
                        gvDR.Item("File") = gvDL_Verz & "\Organizer".TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                        gvDT_Downloads.Rows.Add(gvDR)
                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "Organizer"
                    gvDR.Item("Link") = RowArr(Spalte_eo_download)
                    gvDR.Item("File") = gvDL_Verz & "\Organizer".TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_eo_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_eo_download_aktiv <> -1 Then
                gvsql_eo_dl_aktiv = RowArr(Spalte_eo_download_aktiv)
            End If

            ' DLMGR
            If Spalte_dl_mgr_version <> -1 Then
                gvsql_dlmgr_version = RowArr(Spalte_dl_mgr_version)
            End If

            If Spalte_dl_mgr_download <> -1 Then
                If InStr(RowArr(Spalte_dl_mgr_download), ";", CompareMethod.Text) <> 0 Then
                    Dim a2() = Split(RowArr(Spalte_dl_mgr_download), ";", , CompareMethod.Text)
                    For j = 0 To a2.Length - 1
                        gvDR = gvDT_Downloads.NewRow()
                        gvDR.Item("Programm") = "DLMGR"
                        gvDR.Item("Link") = a2(j)
                        ' Download-manager files target the user's temp folder from
                        ' Environ("Temp") instead of gvDL_Verz. A trailing backslash is removed
                        ' before the file name is appended.
                        gvDR.Item("File") = Environ("Temp").TrimEnd("\") & Module1.GetFileNameFromURL(a2(j))
                        gvDT_Downloads.Rows.Add(gvDR)
                    Next j
                    Erase a2
                Else
                    gvDR = gvDT_Downloads.NewRow()
                    gvDR.Item("Programm") = "DLMGR"
                    gvDR.Item("Link") = RowArr(Spalte_dl_mgr_download)
                    gvDR.Item("File") = Environ("Temp").TrimEnd("\") & Module1.GetFileNameFromURL(RowArr(Spalte_dl_mgr_download))
                    gvDT_Downloads.Rows.Add(gvDR)
                End If
            End If

            If Spalte_dl_mgr_download_aktiv <> -1 Then
                gvsql_dlmgr_dl_aktiv = RowArr(Spalte_dl_mgr_download_aktiv)
            End If

            ' SWS
            ' SWS-EX
            If Spalte_ex_sws <> -1 Then
                ' "0000-00-00" counts as no date and is stored as Nothing. Any other value goes
                ' through CDate, which uses the current culture and throws on text it cannot
                ' parse. That ends the whole call with the later fields unread.
                If RowArr(Spalte_ex_sws).ToString = "0000-00-00" Then
                    gvsql_ex_sws = Nothing
                Else
                    gvsql_ex_sws = CDate(RowArr(Spalte_ex_sws))
                End If
            End If
            ' SWS-DV
            If Spalte_dv_sws <> -1 Then
                If RowArr(Spalte_dv_sws).ToString = "0000-00-00" Then
                    gvsql_dv_sws = Nothing
                Else
                    gvsql_dv_sws = CDate(RowArr(Spalte_dv_sws))
                End If
            End If
            ' SWS-EA
            If Spalte_ea_sws <> -1 Then
                If RowArr(Spalte_ea_sws).ToString = "0000-00-00" Then
                    gvsql_ea_sws = Nothing
                Else
                    gvsql_ea_sws = CDate(RowArr(Spalte_ea_sws))
                End If
            End If
            ' SWS-ET
            If Spalte_et_sws <> -1 Then
                If RowArr(Spalte_et_sws).ToString = "0000-00-00" Then
                    gvsql_et_sws = Nothing
                Else
                    gvsql_et_sws = CDate(RowArr(Spalte_et_sws))
                End If
            End If
            ' SWS-EO
            If Spalte_eo_sws <> -1 Then
                If RowArr(Spalte_eo_sws).ToString = "0000-00-00" Then
                    gvsql_eo_sws = Nothing
                Else
                    gvsql_eo_sws = CDate(RowArr(Spalte_eo_sws))
                End If
            End If
            ' Hostname DLMGR
            If Spalte_hostname_dlmgr <> -1 Then
                ' An empty hostname becomes Nothing, so callers can tell "not set" apart from a
                ' value.
                If RowArr(Spalte_hostname_dlmgr) = "" Then
                    gvhostname_dlmgr_aus_sql_db = Nothing
                Else
                    gvhostname_dlmgr_aus_sql_db = RowArr(Spalte_hostname_dlmgr)
                End If
            End If

            ' SWS_COMM (Windows7-KompatibilityCheck)
            If Spalte_comm_sws <> -1 Then
                ' Same sentinel and CDate handling as the other date columns.
                If RowArr(Spalte_comm_sws).ToString = "0000-00-00" Then
                    gvsql_comm_sws = Nothing
                Else
                    gvsql_comm_sws = CDate(RowArr(Spalte_comm_sws))
                End If
            End If

        Next i
    End Function

    ''' <summary>
    ''' Percent-encodes umlauts and ß as UTF-8 byte pairs, plus a fixed set of reserved characters;
    ''' everything else, including "%", is left as is. Umlauts go first, and no produced sequence
    ''' contains a character replaced later, so nothing is encoded twice. Replace is case-sensitive
    ''' by default, so upper and lower case umlauts map separately. Example: "Größe 1" gives
    ''' "Gr%C3%B6%C3%9Fe%201".
    ''' </summary>
    Function UmlauteErsetzen(ByVal s As String) As String
        s = Replace(s, "Ä", "%C3%84")
        s = Replace(s, "Ö", "%C3%96")
        s = Replace(s, "Ü", "%C3%9c")
        s = Replace(s, "ä", "%C3%A4")
        s = Replace(s, "ö", "%C3%B6")
        s = Replace(s, "ü", "%C3%BC")
        s = Replace(s, "ß", "%C3%9F")
        ' Sonderzeichen wie ! " & ( ) * + , / : ; = ? @ [ ] space ' werden laut 
        ' Standard für das URL-Encoding ersetzt.

        s = Replace(s, " ", "%20")
        s = Replace(s, "!", "%21")
        s = Replace(s, """", "%22")
        s = Replace(s, "&", "%26")
        s = Replace(s, "'", "%27")
        s = Replace(s, "(", "%28")
        s = Replace(s, ")", "%29")
        s = Replace(s, "*", "%2A")
        s = Replace(s, "+", "%2B")
        s = Replace(s, ",", "%2C")
        s = Replace(s, "/", "%2F")
        s = Replace(s, ":", "%3A")
        s = Replace(s, ";", "%3B")
        s = Replace(s, "=", "%3D")
        s = Replace(s, "?", "%3F")
        s = Replace(s, "@", "%40")
        s = Replace(s, "[", "%5B")
        s = Replace(s, "]", "%5D")
        UmlauteErsetzen = s
    End Function

    ' Vergleich der Versionsnummern (die aus der SQL-DB ermittelten mit den aus Filesize gelesenen)

    Function Compare_Version(ByVal SQLVers As String, ByVal ProgVers As String, ByVal Programm As String) As Boolean
        ' Returns True when SQLVers is newer than ProgVers. Dot-separated parts are compared as
        ' integers from the left, so "5.10" beats "5.9". Both need at least two numeric parts,
        ' since Convert.ToInt32 throws on anything else. If every checked part agrees, no branch
        ' returns and Boolean's default False is the result. Example: "5.2.10" against "5.2.9"
        ' gives True at the third part.
        Dim a1() As String = Split(SQLVers, ".")
        Dim a2() As String = Split(ProgVers, ".")
        ' Ist die Version aus der SQL-DB größer als die_fileversion?
        If Convert.ToInt32(a1(0)) > Convert.ToInt32(a2(0)) Then
            ' muss NEU installiert werden
            Return True
        ElseIf Convert.ToInt32(a1(0)) < Convert.ToInt32(a2(0)) Then
            ' ist auf dem neuesten Stand ...
            Return False
        ElseIf Convert.ToInt32(a1(1)) > Convert.ToInt32(a2(1)) Then
            ' muss NEU installiert werden
            Return True
        ElseIf Convert.ToInt32(a1(1)) < Convert.ToInt32(a2(1)) Then
            ' ist auf dem neuesten Stand ...
            Return False
        ElseIf a1.Count = 2 Or a2.Count = 2 Then
            ' Once the first two parts are equal, a two-part version on either side ends the
            ' comparison with False. Example: "5.2" against "5.2.7".
            Return False 'muss geprüft werden
        ElseIf Convert.ToInt32(a1(2)) > Convert.ToInt32(a2(2)) Then
            ' muss NEU installiert werden
            Return True
        ElseIf Convert.ToInt32(a1(2)) < Convert.ToInt32(a2(2)) Then
            ' ist auf dem neuesten Stand ...
            Return False
        ElseIf a1.Count = 3 Or a2.Count = 3 Then
            ' The same rule applies at the third part. Four parts are the most compared, so
            ' anything after the fourth is ignored.
            Return False 'muss geprüft werden
        ElseIf Convert.ToInt32(a1(3)) > Convert.ToInt32(a2(3)) Then
            ' muss NEU installiert werden
            Return True
        ElseIf Convert.ToInt32(a1(3)) < Convert.ToInt32(a2(3)) Then
            ' ist auf dem neuesten Stand ...
            Return False

        End If
    End Function

    ''' <summary>
    ''' Containment guard used before deleting files. GetFullPath resolves "." and "..", so
    ''' "C:\Setups" with "..\x.exe" becomes "C:\x.exe". That does not start with "C:\Setups\", so
    ''' the result is False.
    ''' </summary>
    Private Function LiegtImOrdner(ordner As String, datei As String) As Boolean
        Try
            Dim basis As String = Path.GetFullPath(ordner & "\").TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
            Dim ziel As String = Path.GetFullPath(ordner & "\" & datei)
            ' Strictly inside only: the folder itself or an empty name gives False. Ending basis
            ' with exactly one separator stops "C:\Setups2\a.exe" from matching "C:\Setups".
            ' GetFullPath gives the system's separator ("/" under Mono with MONO_IOMAP).
            ' Subfolders such as "sub\a.exe" count as inside.
            Return ziel.StartsWith(basis, StringComparison.OrdinalIgnoreCase) AndAlso ziel.Length > basis.Length
        Catch ex As Exception
            ' Any exception from path resolution, such as illegal characters in the name, counts
            ' as not inside.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reorders a string of the form dd.mm.yyyy into yyyy_mm_dd using fixed character positions
    ''' 7–10, 4–5 and 1–2. Separators are not checked. A shorter string gives shorter pieces rather
    ''' than an error, because Mid and Left clamp to the string's length.
    ''' </summary>
    Function Datum_drehen(str As String) As String
        Return Mid(str, 7, 4) & "_" & Mid(str, 4, 2) & "_" & Left(str, 2)

    End Function

    ''' <summary>
    ''' Creates the folder if it is missing. A failure is shown in a message box and appended to the
    ''' log, but not rethrown, so callers continue and cannot assume the folder exists afterwards.
    ''' No value is assigned, so the function returns Nothing.
    ''' </summary>
    Function Ordner_erstellen(str As String)
        If Directory.Exists(str) = False Then
            Try
                Directory.CreateDirectory(str)
            Catch ex As Exception
                MsgBox("Der Ordner '" & str & "' konnte nicht automatisch erstellt werden!" & vbCr & vbCr _
                       & "Bitte deaktivieren Sie das Virenschutzprogramm und führen dieses Programm mit administrativen Rechten aus." & vbCr & _
                       "Sollte das Problem weiterhin bestehen, wenden Sie sich bitte an QuaroZo.")

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   " + "Ordner_erstellen: " & ex.Message)
                gvfs.Close()
            End Try
        End If

    End Function

End Module
