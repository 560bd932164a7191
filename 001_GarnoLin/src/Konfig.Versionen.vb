Imports System.IO
Imports Npgsql

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Die Prüfung auf Updates (Link "Jetzt prüfen", Menü des Symbols, Timer_auto_check): Praxis beim
    ''' Update-Server suchen, ihre Zeile holen, die Versionen in die Liste tragen, Symbol und Hinweise
    ''' setzen, dann die Setup-Dateien prüfen.
    ''' </summary>
    Public Sub cmd_check_Click_1(sender As Object, e As EventArgs)
        Dim DBValue As String
        Dim ID_EX As String = "", ID_DV As String = "", ID_EA As String = ""
        ' Base address of the update server. gvUseSSL only switches the scheme, and both query
        ' scripts below are appended to this address.
        Dim Server As String = If(gvUseSSL, "https", "http") & "://download.example/"
        ' The INI file receives the practice name, the place and the time of the last full check.
        Dim IniDatei As String = Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini"

        ' Eine Prüfung leert die Liste, die ein laufender Download abarbeitet.
        If worker.IsBusy Or worker_cfsetups.IsBusy Then Exit Sub

        gvHeute = Today
        lbl_fehler_check.Visible = False
        lbl_fehler_check.Text = ""
        ' Both timers stay off while the check runs. Every exit except the self-update one calls
        ' Chk_timer_CheckedChanged afterwards, either directly or through
        ' Verbindungsfehler_anzeigen.
        Timer_auto_check.Enabled = False
        Timer_next_check.Enabled = False
        lbl_next_check.Visible = False
        ' These flags are reset so that a failure from an earlier check does not carry over into
        ' this one.
        gvVerbindungsfehler_CheckPraxis_in_MySQL = False
        gvVerbindungsfehler_Get_SQLData = False
        gvPraxis_in_MySQL_vorhanden = False

        ' Each log entry opens the file for appending and closes it again, so the log is never
        ' held open between writes.
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   cmd_check_Click_1: Start Prüfung auf Updates")
        gvfs.Close()

        ' Praxis-ID in den Postgres-Datenbanken (Schema praxisident, Tabelle customer)
        gvSchema_Ex_existiert = gvEX_installed AndAlso Praxisident_lesen(gvExpressDB, ID_EX)
        ' AndAlso means a database is queried only when its product is installed, and for DV only
        ' in the "sql" variant. An ID that is not queried or not readable stays "".
        gvSchema_DV_existiert = gvDV_installed AndAlso gvDVVariante = "sql" AndAlso Praxisident_lesen(gvDVDB, ID_DV)
        gvSchema_EA_existiert = gvEA_installed AndAlso Praxisident_lesen(gvEADB, ID_EA)
        ' The first non-empty ID wins, in the order EX, DV, EA. For example, EX "" and DV "1234"
        ' give "1234".
        gvPraxis_ID = If(ID_EX <> "", ID_EX, If(ID_DV <> "", ID_DV, ID_EA))

        ' Praxis beim Server: über die ID, sonst über Name und Ort
        DBValue = Datenbankzugriff.MySQL_Zugriff(Server & "Abfrage_DLMGR_Praxis_POST.php", "POST", "praxisid=" & gvPraxis_ID & "&praxis=" & UmlauteErsetzen(gvPraxis) & "&ort=" & UmlauteErsetzen(gvOrt))
        ' The server query reports a connection failure as the literal text "Verbindungsfehler".
        ' Verbindungsfehler_anzeigen then sets the red icon and the check ends.
        If DBValue = "Verbindungsfehler" Then
            gvVerbindungsfehler_CheckPraxis_in_MySQL = True
            Verbindungsfehler_anzeigen("Verbindungsfehler bei der Suche nach der Praxis")
            Exit Sub
        End If
        ' A found practice comes back with "?S?" in the reply. Any other reply is logged word for
        ' word and shown as "not in the database", without a red icon.
        If InStr(DBValue, "?S?") = 0 Then
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: Praxis '" & gvPraxis & ", " & gvOrt & "' (Praxis-ID '" & gvPraxis_ID & "') ist nicht in der MySQL-DB vorhanden: " & DBValue)
            gvfs.Close()
            lbl_fehler_check.Text = "Fehler: Die Praxis ist in der Update-Datenbank nicht vorhanden"
            lbl_fehler_check.Visible = True
            Chk_timer_CheckedChanged(sender, e)
            Exit Sub
        End If
        gvPraxis_in_MySQL_vorhanden = True
        ' The text before the first "?S?" becomes the practice ID and replaces the one read
        ' locally. For example, "4711?S?…" gives "4711".
        gvPraxis_ID = Split(DBValue, "?S?")(0)
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   cmd_check_Click_1: Praxis-ID aus der MySQL-DB = " & gvPraxis_ID)
        gvfs.Close()

        ' Die Datenbanken tragen die ID des Servers.
        If (gvSchema_Ex_existiert And ID_EX <> gvPraxis_ID) Or (gvSchema_DV_existiert And ID_DV <> gvPraxis_ID) Or (gvSchema_EA_existiert And ID_EA <> gvPraxis_ID) Then
            Update_cf_praxisident()
        End If
        ' Runs on every check that gets this far, after any update above.
        Create_cf_praxisident()

        ' Die Zeile der Praxis: Versionen, Links, Freigaben, Wartungsverträge
        DBValue = Datenbankzugriff.MySQL_Zugriff(Server & "Abfrage_DLMGR_POST.php", "POST", "praxisid=" & gvPraxis_ID)
        ' The second reply counts only if it contains "???". Otherwise the whole reply is logged
        ' and treated like a connection failure.
        If InStr(DBValue, "???") = 0 Then
            gvVerbindungsfehler_Get_SQLData = True
            Verbindungsfehler_anzeigen("Daten der Praxis konnten nicht geholt werden: " & DBValue)
            Exit Sub
        End If
        ' The table is emptied first, so Splitten (given field positions 0 to 27) refills it
        ' rather than adding to the previous check's rows.
        gvDT_Downloads.Clear()
        Splitten(DBValue, 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24, 25, 26, 27)

        Ordner_erstellen(Environ("PUBLIC") & "\QuaroZo\CfDownloadManager")
        ' If the server's name or place differs, the server values replace the local ones and are
        ' saved to the INI. gvPraxisnameHasChanged keeps the old "Name, Ort" for the log line.
        If gvsql_praxis <> gvPraxis Or gvsql_ort <> gvOrt Then
            gvPraxisnameHasChanged = gvPraxis & ", " & gvOrt
            gvPraxis = gvsql_praxis
            gvOrt = gvsql_ort
            INI_Write("GLOBAL", "Praxisname", gvPraxis, IniDatei)
            INI_Write("GLOBAL", "Praxisort", gvOrt, IniDatei)
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: Praxis geändert von '" & gvPraxisnameHasChanged & "' auf '" & gvPraxis & ", " & gvOrt & "'")
            gvfs.Close()
        End If
        ' A Label shows a single & as a mnemonic prefix, so each & is doubled. "Müller & Partner"
        ' then appears unchanged.
        Label_Praxis.Text = "für Praxis: " & Replace(gvPraxis, "&", "&&") & ", " & gvOrt
        Label_Praxis.Visible = True

        ' The list is filled before the self-update branch, so it is current even when that branch
        ' leaves early.
        Dim Updates_vorhanden As Boolean = Versionen_anzeigen()

        ' Selbst-Update: neuere Version des Download Managers, zum Herunterladen freigegeben
        If gvsql_dlmgr_dl_aktiv = "1" AndAlso Compare_Version(gvsql_dlmgr_version, Application.ProductVersion, "DLMGR") Then
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: Neue Version des Download Managers " & gvsql_dlmgr_version & " verfügbar -> Selfupdate")
            gvfs.Close()
            gvSelfupdate_available = True
            gvDo_Selfupdate = True
            cmd_Download_Click(sender, e)
            Exit Sub
        End If

        ' Symbol und Hinweis (der Hinweis nur, wenn das Fenster verborgen ist)
        If DGV_Installed.Rows.Count = 0 Then
            icon_app_tray.Icon = My.Resources.Resources.CF_DLMGR_Tray_Green
            icon_app_tray.Text = "CF Download Manager"
            If Not Me.Visible Then
                Dim Hinweis As New KeineProgramme
                Hinweis.Show()
            End If
        ElseIf Updates_vorhanden Then
            icon_app_tray.Icon = My.Resources.Resources.CF_DLMGR_Tray_Yellow
            icon_app_tray.Text = "CF Download Manager: Programmupdate verfügbar"
            If Not Me.Visible Then
                Dim Hinweis As New Global.GarnoLin.Update
                Hinweis.Show()
            End If
        Else
            icon_app_tray.Icon = My.Resources.Resources.CF_DLMGR_Tray_Green
            icon_app_tray.Text = "CF Download Manager"
            If Not Me.Visible Then
                Dim Hinweis As New Kein_Update
                Hinweis.Show()
            End If
        End If
        ' The filter "Link <> ''" matches only rows with a non-empty Link. Rows whose Link is null
        ' do not match either.
        LinksDerUpdatesAnzeigenToolStripMenuItem.Enabled = gvDT_Downloads.Select("Link <> ''").Length > 0

        ' LastCheck is written only when the check gets this far. Failed runs and self-update runs
        ' leave the old value.
        Dim LastCheck As String = Format(Now, "dd.MM.yyyy HH:mm")
        INI_Write("GLOBAL", "LastCheck", LastCheck, IniDatei)
        Label_last_Check.Text = "Letzter Check: " & LastCheck
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   cmd_check_Click_1: Ende Prüfung auf Updates, Updates verfügbar = " & Updates_vorhanden)
        gvfs.Close()
        Chk_timer_CheckedChanged(sender, e)

        ' Setup-Dateien: neu, wenn sie im Zielordner fehlen oder ihre Größe abweicht
        Check_cfsetups()
        If gvNewCfsetupsAvailable Then
            For Each Zeile As DataRow In gvDT_Downloads_cfsetups.Rows
                Dim Datei As String = Zeile("PfadServer") & "\" & Zeile("Datei")
                ' OrElse keeps FileLen from being called on a missing file, where it would throw.
                ' Example: FileSize 5000 with 4990 bytes on disk gives True.
                Zeile("NewVersion") = Not File.Exists(Datei) OrElse FileLen(Datei) <> CLng(Zeile("FileSize"))
            Next
            gvview_cfsetups.RowFilter = "NewVersion = 'True'"
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: Neue Setup-Dateien = " & gvview_cfsetups.Count)
            gvfs.Close()
            ' A download starts only when the filter leaves at least one row.
            If gvview_cfsetups.Count > 0 Then cmd_Download_cfsetups(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Trägt in jede Zeile der Liste die Version des Servers ein und gibt True zurück, wenn ein
    ''' Programm eine neuere hat. Herunterladen lässt sich nur, was freigegeben ist und einen gültigen
    ''' Wartungsvertrag hat; sonst steht der Grund in lbl_fehler_check.
    ''' </summary>
    Public Function Versionen_anzeigen() As Boolean
        Dim OhneVertrag As String = "", NichtFreigegeben As String = ""
        ' The result starts False and is ORed with each program's result, so one newer version is
        ' enough to make it True.
        Versionen_anzeigen = False
        ' Reset before the loop. Afterwards, a value above 0 makes the install column visible.
        gvZähler_found_inst_files = 0
        For i = 0 To DGV_Installed.Rows.Count - 1
            ' Names are compared literally, leading space included. Rows with any other name are
            ' left untouched and add nothing.
            Select Case DGV_Installed.Item("Programmname", i).Value
                Case " dental/ortho Express"
                    gvEXUpdateAvailable = Zeile_prüfen(i, gvsql_ex_version, gvEXVersion, gvsql_ex_dl_aktiv, "EX", "Express", OhneVertrag, NichtFreigegeben)
                    Versionen_anzeigen = Versionen_anzeigen Or gvEXUpdateAvailable
                Case " dental Vision"
                    gvDVUpdateAvailable = Zeile_prüfen(i, gvsql_dv_version, gvDVVersion, gvsql_dv_dl_aktiv, "DV", "Dentvis", OhneVertrag, NichtFreigegeben)
                    Versionen_anzeigen = Versionen_anzeigen Or gvDVUpdateAvailable
                Case " eArchiv"
                    gvEAUpdateAvailable = Zeile_prüfen(i, gvsql_ea_version, gvEAVersion, gvsql_ea_dl_aktiv, "EA", "eArchiv", OhneVertrag, NichtFreigegeben)
                    Versionen_anzeigen = Versionen_anzeigen Or gvEAUpdateAvailable
                Case " express Timer"
                    gvETUpdateAvailable = Zeile_prüfen(i, gvsql_et_version, gvETVersion, gvsql_et_dl_aktiv, "ET", "Timer", OhneVertrag, NichtFreigegeben)
                    Versionen_anzeigen = Versionen_anzeigen Or gvETUpdateAvailable
                Case " express Organizer"
                    gvEOUpdateAvailable = Zeile_prüfen(i, gvsql_eo_version, gvEOVersion, gvsql_eo_dl_aktiv, "EO", "Organizer", OhneVertrag, NichtFreigegeben)
                    Versionen_anzeigen = Versionen_anzeigen Or gvEOUpdateAvailable
            End Select
        Next
        DGV_Installed.Columns("install").Visible = gvZähler_found_inst_files > 0
        ' Both lists are empty only when every row was current or downloadable. In that case the
        ' label keeps its current state.
        If OhneVertrag & NichtFreigegeben <> "" Then
            ' Mid(…, 3) drops the leading ", " that each entry brings, so ", Timer, eArchiv"
            ' becomes "Timer, eArchiv". When both lists have entries, a semicolon separates them.
            lbl_fehler_check.Text = "Fehler: Download nicht möglich -" & If(OhneVertrag <> "", " kein gültiger Wartungsvertrag für " & Mid(OhneVertrag, 3), "") &
                                    If(NichtFreigegeben <> "", If(OhneVertrag <> "", ";", "") & " nicht freigegeben: " & Mid(NichtFreigegeben, 3), "")
            lbl_fehler_check.Visible = True
        End If
    End Function

    ''' <summary>
    ''' Eine Zeile der Liste: Compare_Version entscheidet, Check zeigt "Herunterladen..." nur bei
    ''' Freigabe ("1") und gültigem Wartungsvertrag, sonst kommt der Name zu OhneVertrag bzw.
    ''' NichtFreigegeben. Ordner ist der Name des Programms in gvview und sein Ordner unter gvDL_Verz.
    ''' </summary>
    Private Function Zeile_prüfen(ByVal Zeile As Integer, ByVal SQLVersion As String, ByVal ProgVersion As String, ByVal Download_aktiv As String, ByVal Programm As String, ByVal Ordner As String, ByRef OhneVertrag As String, ByRef NichtFreigegeben As String) As Boolean
        ' Trim removes the list name's leading space, so messages read "Timer" rather than "
        ' Timer".
        Dim Name As String = Trim(DGV_Installed.Item("Programmname", Zeile).Value)
        Zeile_prüfen = Compare_Version(SQLVersion, ProgVersion, Programm)
        ' Check and Info are reset on every call, so a row that was downloadable before does not
        ' keep "Herunterladen..." or the Info image.
        DGV_Installed.Item("Check", Zeile).Value = "Jetzt prüfen"
        DGV_Installed.Item("Info", Zeile).Value = My.Resources.Resources._Nothing
        If Zeile_prüfen = False Then
            DGV_Installed.Item("available_version", Zeile).Value = "aktuell     "
        Else
            DGV_Installed.Item("available_version", Zeile).Value = "verfügbar: " & SQLVersion
            ' Release is checked before the contract, so an unreleased version goes to
            ' NichtFreigegeben without calling SWS_Compare. In both cases the function still
            ' returns True.
            If Download_aktiv <> "1" Then
                NichtFreigegeben &= ", " & Name
            ElseIf SWS_Compare(Programm) = False Then
                OhneVertrag &= ", " & Name
            Else
                DGV_Installed.Item("Check", Zeile).Value = "Herunterladen..."
                ' The click handler does not look at this image. It checks "Herunterladen..." and
                ' AnschreibenAvailable again.
                If AnschreibenAvailable(Ordner) Then DGV_Installed.Item("Info", Zeile).Value = My.Resources.Resources.Info_24
            End If
        End If
        ' Check_inst_files runs in "check" mode only when the program has a folder under
        ' gvDL_Verz. It gets Ordner here, while the click handler passes Inst_Ordner.
        If Directory.Exists(gvDL_Verz & "\" & Ordner) Then Check_inst_files(Ordner, Zeile, "check")

        gvfs = File.AppendText(gvLogDateiname)
        ' Records the installed version, the server version and the resulting Check text.
        gvfs.WriteLine(Now & "   cmd_check_Click_1: " & Name & " installiert " & ProgVersion & ", Server " & SQLVersion & " -> " & DGV_Installed.Item("Check", Zeile).Value)
        gvfs.Close()
    End Function

    ''' <summary>
    ''' Liest die Praxis-ID aus praxisident.customer der Datenbank; False, wenn es die Tabelle dort
    ''' nicht gibt oder die Datenbank nicht erreichbar ist.
    ''' </summary>
    Friend Function Praxisident_lesen(ByVal DB As String, ByRef Praxis_ID As String) As Boolean
        ' Pooling=false makes each Close end the server connection. Timeout=15 limits the wait for
        ' connecting to 15 seconds.
        Dim conn As New NpgsqlConnection("Server=" & Postgreserver.Text & ";Port=" & gvPostgresPort & ";Userid=" & gvPostgresUser & ";Database=" & DB & ";password=" & gvPostgresPwd & ";Pooling=false;Encoding=UTF8;Timeout=15;SslMode=Disable")
        Try
            conn.Open()
            ' ExecuteScalar gives the first column of the first row. With no row it gives Nothing,
            ' which & "" turns into "", so True can come back with an empty ID.
            Praxis_ID = New NpgsqlCommand("select customer_id from praxisident.customer;", conn).ExecuteScalar() & ""
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: Praxis-ID in '" & DB & ".praxisident' = " & Praxis_ID)
            gvfs.Close()
            Return True
        Catch ex As Exception
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   cmd_check_Click_1: '" & DB & ".praxisident.customer' nicht lesbar: " & ex.Message)
            gvfs.Close()
            Return False
        Finally
            ' Runs on both paths, including when Open itself failed.
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Shared failure path for both server queries: it logs, sets the red icon and label, and shows
    ''' the hint while the form is hidden. It then calls Chk_timer_CheckedChanged so the timer
    ''' handling after a check runs here too.
    ''' </summary>
    Private Sub Verbindungsfehler_anzeigen(ByVal Grund As String)
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   cmd_check_Click_1: " & Grund)
        gvfs.Close()
        icon_app_tray.Icon = My.Resources.Resources.CF_DLMGR_Tray_Red
        icon_app_tray.Text = "CF Download Manager: Verbindungsfehler"
        lbl_fehler_check.Text = "Fehler: Verbindungsfehler zur CF-Updatedatenbank"
        lbl_fehler_check.Visible = True
        If Not Me.Visible Then
            Dim Hinweis As New Verbindungsfehler
            Hinweis.Show()
        End If
        Chk_timer_CheckedChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Links der Liste, nach Spalte.
    ''' </summary>
    Private Sub DGV_Installed_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Installed.CellContentClick
        ' Header cells report RowIndex -1, so those clicks are ignored.
        If e.RowIndex < 0 Then Exit Sub
        ' Der Ordner des Programms unter gvDL_Verz und der Name, den Check_inst_files prüft
        Dim Ordner As String = "", Inst_Ordner As String = ""
        ' An unknown program name leaves both folder names empty.
        Select Case DGV_Installed.Item("Programmname", e.RowIndex).Value
            Case " dental/ortho Express" : Ordner = "Express" : Inst_Ordner = "Express"
            Case " dental Vision" : Ordner = "Dentvis" : Inst_Ordner = "dentvis"
            Case " eArchiv" : Ordner = "eArchiv" : Inst_Ordner = "eArchiv"
            Case " express Timer" : Ordner = "Timer" : Inst_Ordner = "Timer"
            Case " express Organizer" : Ordner = "Organizer" : Inst_Ordner = "Organizer"
        End Select
        ' The action is chosen by column name and then by the cell's text. A cell whose text
        ' matches none of the cases does nothing.
        Select Case DGV_Installed.Columns(e.ColumnIndex).Name
            Case "Check"
                If DGV_Installed.Item(e.ColumnIndex, e.RowIndex).Value = "Jetzt prüfen" Then
                    ' Reruns the whole check, which returns at once while either download worker
                    ' is busy.
                    cmd_check_Click_1(sender, e)
                ElseIf DGV_Installed.Item(e.ColumnIndex, e.RowIndex).Value = "Herunterladen..." Then
                    cmd_Download_Click(sender, e)
                End If
            Case "Info"
                ' Das Info-Bild steht nur bei einem Update mit Anschreiben.
                If DGV_Installed.Item("Check", e.RowIndex).Value = "Herunterladen..." AndAlso AnschreibenAvailable(Ordner) Then
                    ' Marks the coming download as the Anschreiben-only one before starting it.
                    gvDonwloadOnlyAnschreiben = True
                    cmd_Download_Click(sender, e)
                End If
            Case "install"
                If DGV_Installed.Item(e.ColumnIndex, e.RowIndex).Value = "Update installieren" Then
                    ' Passes Inst_Ordner, not Ordner, so dental Vision is checked as "dentvis".
                    Check_inst_files(Inst_Ordner, e.RowIndex, "install")
                End If
            Case "open_folder"
                ' An empty cell means there is nothing to open. A failure to open the folder is
                ' only logged.
                If DGV_Installed.Item(e.ColumnIndex, e.RowIndex).Value <> "" Then
                    Try
                        Process.Start(gvDL_Verz & "\" & Ordner)
                    Catch ex As Exception
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   DGV_Installed: Ordner '" & gvDL_Verz & "\" & Ordner & "' konnte nicht geöffnet werden: " & ex.Message)
                        gvfs.Close()
                    End Try
                End If
        End Select
    End Sub

End Class
