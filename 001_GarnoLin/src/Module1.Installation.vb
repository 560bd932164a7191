Imports System.IO
Imports System.Management

Partial Module Module1

    ''' <summary>
    ''' Serves two modes for one product folder under gvDL_Verz: "check" counts the installer files
    ''' there and sets the row's install column, and "install" runs them on a server after
    ''' confirmation. For any other action the function only lists the folder. The "check" mode ends
    ''' early when there is nothing to offer.
    ''' </summary>
    Function Check_inst_files(ByVal Ordner As String, ByVal DGV_index As Integer, ByVal action As String)

        Dim dirDL_Verz As New DirectoryInfo(gvDL_Verz)

        Dim fi As FileInfo
        Dim Zähler_Dateien As Integer = 0
        Dim msg_res As String = "" '= Rückgabewert vom Box-Klick bei: Update jetzt installieren?
        Dim dirFirmenVerz As New DirectoryInfo(gvDL_Verz & "\" & Ordner)
        ' The folder is listed once, top level only, and this same array drives the count, the
        ' installer runs and the later renaming. Files added during the install are therefore not
        ' seen by this call.
        Dim files() As FileInfo = dirFirmenVerz.GetFiles("*.*", SearchOption.TopDirectoryOnly)

        If action = "check" Then
            For Each fi In files
                ' A file counts as an installer when its last three characters, in any case, are
                ' EXE, MSI or BAT. For example, setup.msi matches, while setup.msi.installiert
                ' ends in "ert" and is no longer counted.
                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                    ' The global counter is not reset here, so it adds up the installer files of
                    ' every folder checked until other code resets it.
                    gvZähler_found_inst_files += 1
                    Zähler_Dateien += 1
                End If
            Next
            ' The update is offered only when installers exist and available_version differs from
            ' "aktuell" padded with five spaces. The comparison is exact, so "aktuell" without the
            ' spaces still counts as an update.
            If Zähler_Dateien > 0 _
                And Konfig.DGV_Installed.Item(Konfig.DGV_Installed.Columns("available_version").Index, DGV_index).Value <> "aktuell     " Then
                Konfig.DGV_Installed.Item(Konfig.DGV_Installed.Columns("install").Index, DGV_index).Value = "Update installieren"
            Else
                ' The column is cleared when nothing is offered, and the function returns without
                ' running the install branch.
                Konfig.DGV_Installed.Item(Konfig.DGV_Installed.Columns("install").Index, DGV_index).Value = ""
                Exit Function
            End If
        End If

        If action = "install" Then

            ' Only the server may install. A client shows the server name, IP address and update
            ' folder, then sets gvExitInstall so the caller can stop.
            If gvIsServer = False Then
                MessageBox.Show("Bitte installieren Sie das Update auf Ihrem Server!" & vbCr & vbCr & _
                                "Ihr Server heißt:" & vbCr & gvServername & vbCr & vbCr & _
                                "...und hat die IP-Adresse:" & vbCr & gvServerIPAdress & vbCr & vbCr & _
                                "Dieser Ordner auf Ihrem Server enthält die Updates:" & vbCr & gvForumFolder & vbCr & vbCr & _
                                "Sollten Sie keinen Zugang zum Server haben, wenden Sie sich bitte an Ihren IT-Betreuer.", _
                                "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                gvExitInstall = True
                Exit Function
            Else
                gvExitInstall = False
            End If

            ' Each of the five known folders gets its own warning to close that program on all
            ' PCs. For any other folder no prompt is shown and msg_res keeps its initial "".
            If Ordner = "Express" Then
                msg_res = MessageBox.Show(Ordner & ": Update jetzt installieren?" & vbCr & vbCr & _
                                          "Bevor Sie auf 'JA' klicken, beenden Sie bitte an allen PCs das dental/ortho Express!!!", _
                                          "Update(s) installieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            ElseIf Ordner = "dentvis" Then
                msg_res = MessageBox.Show(Ordner & ": Update jetzt installieren?" & vbCr & vbCr & _
                                          "Bevor Sie auf 'JA' klicken, beenden Sie bitte an allen PCs das dental Vision!!!", _
                                          "Update(s) installieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            ElseIf Ordner = "eArchiv" Then
                msg_res = MessageBox.Show(Ordner & ": Update jetzt installieren?" & vbCr & vbCr & _
                                          "Bevor Sie auf 'JA' klicken, beenden Sie bitte an allen PCs das eArchiv!!!", _
                                          "Update(s) installieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ElseIf Ordner = "Timer" Then
                msg_res = MessageBox.Show(Ordner & ": Update jetzt installieren?" & vbCr & vbCr & _
                                          "Bevor Sie auf 'JA' klicken, beenden Sie bitte an allen PCs den express Timer!!!", _
                                          "Update(s) installieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            ElseIf Ordner = "Organizer" Then
                msg_res = MessageBox.Show(Ordner & ": Update jetzt installieren?" & vbCr & vbCr & _
                                          "Bevor Sie auf 'JA' klicken, beenden Sie bitte an allen PCs den express Organizer!!!", _
                                          "Update(s) installieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            End If

            ' Installation goes ahead unless the answer equals the text form of vbNo. The initial
            ' "" of an unprompted folder is not that text, so such a folder proceeds without a
            ' question.
            If msg_res <> CStr(vbNo) Then
                Dim hinweisVS As HinweisVirenschutz
                If Ordner = "Express" Then
                    hinweisVS = New HinweisVirenschutz("Express")
                ElseIf Ordner = "dentvis" Then
                    hinweisVS = New HinweisVirenschutz("dental Vision")
                ElseIf Ordner = "eArchiv" Then
                    hinweisVS = New HinweisVirenschutz("eArchiv")
                ElseIf Ordner = "Timer" Then
                    hinweisVS = New HinweisVirenschutz("express Timer")
                ElseIf Ordner = "Organizer" Then
                    hinweisVS = New HinweisVirenschutz("express Organizer")
                Else
                    hinweisVS = New HinweisVirenschutz()
                End If
                ' The warning dialog is modal to Konfig. Any result other than Cancel starts the
                ' installers.
                If hinweisVS.ShowDialog(Konfig) <> Windows.Forms.DialogResult.Cancel Then

                    For Each fi In files
                        If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then

                            ' Each installer is waited for before the next starts, so the
                            ' installers run one after another in the order GetFiles returned
                            ' them.
                            Dim newprog As Process = Process.Start(fi.FullName)
                            newprog.WaitForExit()
                        End If
                    Next

                    ' Files are marked as installed only if the installed version read by Check_EX
                    ' now matches the expected SQL version. Otherwise they stay in place and the
                    ' next "check" offers them again. The four branches below follow the same
                    ' pattern for their own products.
                    If Ordner = "Express" Then
                        Check_EX()
                        If gvEXVersion = gvsql_ex_version Then
                            For Each fi In files
                                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                                    ' This retries until the original path is gone, sleeping 50 ms
                                    ' per attempt. A move that fails, for example because the file
                                    ' is still locked, is swallowed and tried again.
                                    Do Until System.IO.File.Exists(fi.FullName) = False
                                        Try
                                            System.Threading.Thread.Sleep(50)
                                            ' Appending ".installiert" changes the extension, so
                                            ' the extension test no longer matches the file.
                                            ' Overwrite is True, so a leftover file from an
                                            ' earlier run with the same name is replaced.
                                            My.Computer.FileSystem.MoveFile(fi.FullName, fi.FullName & ".installiert", True)
                                        Catch ex As Exception

                                        End Try
                                    Loop
                                End If
                            Next
                        End If
                    ElseIf Ordner = "dentvis" Then
                        Check_DV()
                        If gvDVVersion = gvsql_dv_version Then
                            For Each fi In files
                                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                                    Do Until System.IO.File.Exists(fi.FullName) = False
                                        Try
                                            System.Threading.Thread.Sleep(50)
                                            My.Computer.FileSystem.MoveFile(fi.FullName, fi.FullName & ".installiert", True)
                                        Catch ex As Exception

                                        End Try
                                    Loop
                                End If
                            Next
                        End If
                    ElseIf Ordner = "eArchiv" Then
                        Check_EA()
                        If gvEAVersion = gvsql_ea_version Then
                            For Each fi In files
                                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                                    Do Until System.IO.File.Exists(fi.FullName) = False
                                        Try
                                            System.Threading.Thread.Sleep(50)
                                            My.Computer.FileSystem.MoveFile(fi.FullName, fi.FullName & ".installiert", True)
                                        Catch ex As Exception

                                        End Try
                                    Loop
                                End If
                            Next
                        End If
                    ElseIf Ordner = "Timer" Then
                        Check_ET()
                        If gvETVersion = gvsql_et_version Then
                            For Each fi In files
                                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                                    Do Until System.IO.File.Exists(fi.FullName) = False
                                        Try
                                            System.Threading.Thread.Sleep(50)
                                            My.Computer.FileSystem.MoveFile(fi.FullName, fi.FullName & ".installiert", True)
                                        Catch ex As Exception

                                        End Try
                                    Loop
                                End If
                            Next
                        End If
                    ElseIf Ordner = "Organizer" Then
                        Check_EO()
                        If gvEOVersion = gvsql_eo_version Then
                            For Each fi In files
                                If UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "EXE" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "MSI" Or UCase(Microsoft.VisualBasic.Right(fi.FullName, 3)) = "BAT" Then
                                    Do Until System.IO.File.Exists(fi.FullName) = False
                                        Try
                                            System.Threading.Thread.Sleep(50)
                                            My.Computer.FileSystem.MoveFile(fi.FullName, fi.FullName & ".installiert", True)
                                        Catch ex As Exception

                                        End Try
                                    Loop
                                End If
                            Next
                        End If
                    End If
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Reports whether another process named GarnoLin is running besides this one. If one is, the
    ''' start window is hidden and a notice is shown before returning True.
    ''' </summary>
    Function GetAllProcs() As Boolean
        Dim currentProc As Process = Process.GetCurrentProcess
        For Each p As Process In Process.GetProcesses()
            ' Unter Mono ist der Name eines seit dem Auslesen der Liste beendeten Prozesses nicht mehr lesbar: er wird übersprungen.
            Try
                If p.ProcessName = "GarnoLin" Then
                    ' Process ids are compared as text. Only a GarnoLin process with a different
                    ' id counts as a second instance.
                    If p.Id.ToString <> currentProc.Id.ToString Then
                        Startfenster.Visible = False
                        MsgBox("Das Programm ist bereits gestartet!" & vbCr & vbCr & _
                               "Bitte schauen Sie in der Taskleiste bei den gestarteten Programmen nach..." & vbCr & _
                               "(unten rechts bei der Uhrzeit)", vbMsgBoxSetForeground, "Hinweis")
                        Return True
                    End If
                End If
            Catch ex As InvalidOperationException
            End Try
        Next
        Return False

    End Function

    ''' <summary>
    ''' Scans gvview for rows whose Programm equals the argument. It returns True once such a row's
    ''' Link contains "Anschreiben" in any case.
    ''' </summary>
    Function AnschreibenAvailable(ByVal Programm As String) As Boolean
        Dim dRowView As DataRowView

        For Each dRowView In gvview
            If dRowView.Item("Programm") = Programm Then
                ' The loop index is not read inside the body, so the loop only requires
                ' DGV_Installed to have at least one row. With zero rows, no match can return
                ' True.
                For Zähler_index As Integer = 0 To (Konfig.DGV_Installed.Rows.Count - 1)
                    If InStr(dRowView.Item("Link"), "Anschreiben", CompareMethod.Text) <> 0 Then
                        Return True
                    End If
                Next
            End If

        Next

        Return False
    End Function

    ''' <summary>
    ''' Reads the Timer serial number, unlock code and module list from Tisdb.ini under gvCFDataRoot
    ''' into the gvET_ globals, and logs each result. When the file is absent, all three globals are
    ''' set to "nicht ermittelbar".
    ''' </summary>
    Function Check_ET_Lizenz()
        Dim value As String = ""

        If System.IO.File.Exists(gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini") = True Then

            'einlesen von: Seriennummer
            gvET_SN = INI_Read("Lizenzierung", "Seriennummer", gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini")

            'einlesen von: Freischaltcode
            gvET_Code = INI_Read("Lizenzierung", "Code", gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini")

            gvfs = File.AppendText(gvLogDateiname)
            ' The unlock code is not written to the log. Only whether it is empty or present is
            ' recorded.
            gvfs.WriteLine(Now & "   Check_ET_Lizenz: Timer Seriennummer = " & gvET_SN & ", Freischaltcode = " & If(gvET_Code = "", "(leer)", "(vorhanden)"))
            gvfs.Close()

            'einlesen von: Programmpaket-Lizenzierung
            value = INI_Read("ProgModule", "Lizenzen", gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini")

            ' An empty value or "?" both mean no licensed modules, and gvET_ProgModule then holds
            ' "keine Module" instead of the raw value.
            If value = "" Or value = "?" Then

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET_Lizenz: Timer Seriennummer Prog.-module = keine Module")
                gvfs.Close()

                gvET_ProgModule = "keine Module"
            Else

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET_Lizenz: Timer Seriennummer Prog.-module = " & value)
                gvfs.Close()

                gvET_ProgModule = value

            End If

        Else  'else von: If System.IO.File.Exists(gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini") = True - Tisdb.ini ist nicht da

            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Check_ET_Lizenz: Tisdb.ini nicht gefunden...")
            gvfs.Close()

            gvET_SN = "nicht ermittelbar"
            gvET_Code = "nicht ermittelbar"
            gvET_ProgModule = "nicht ermittelbar"

        End If 'von: If System.IO.File.Exists(gvCFDataRoot & "\ExpressTimer\Daten\Tisdb.ini") = True

    End Function

    ''' <summary>
    ''' Asks the download server over HTTPS or HTTP, depending on gvUseSSL, whether new cfsetups
    ''' entries exist, and sets gvNewCfsetupsAvailable. Every error answer sets the flag to False
    ''' and returns.
    ''' </summary>
    Function Check_cfsetups()
        Dim Versuch As Integer '= Dieser Iterator (1) wird verwendet, um die Anzahl der Zugriffsversuche auf die Datenbankabfrage zu zählen. Bei 2 wird abgebrochen.
        Dim DBValue As String

        Do
            If gvUseSSL Then
                DBValue = Datenbankzugriff.MySQL_Zugriff("https://download.example/Abfrage_DLMGR_cfsetups_POST.php", "POST", "prog=true")
            Else
                DBValue = Datenbankzugriff.MySQL_Zugriff("http://download.example/Abfrage_DLMGR_cfsetups_POST.php", "POST", "prog=true")
            End If

            ' The answers "Verbindungsfehler", a missing-table message, "Keine passenden Einträge
            ' vorhanden." and an empty string each end the check with the flag False. Three of
            ' them write the same connection-error log line.
            If DBValue = "Verbindungsfehler" Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_cfsetups: Verbindungsfehler zur MySQL Tabelle 'Updates_cfsetups'")
                gvfs.Close()
                gvNewCfsetupsAvailable = False
                Exit Function
            End If

            If InStr(DBValue, "doesn't exist", CompareMethod.Text) > 0 Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_cfsetups: MySQL Tabelle 'Updates_cfsetups' existiert nicht")
                gvfs.Close()
                gvNewCfsetupsAvailable = False
                Exit Function
            End If

            If DBValue = "Keine passenden Einträge vorhanden." Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_cfsetups: Verbindungsfehler zur MySQL Tabelle 'Updates_cfsetups'")
                gvfs.Close()
                gvNewCfsetupsAvailable = False
                Exit Function
            End If

            If DBValue = "" Then
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_cfsetups: Verbindungsfehler zur MySQL Tabelle 'Updates_cfsetups'")
                gvfs.Close()
                gvNewCfsetupsAvailable = False
                Exit Function
            End If

            ' A refused access gets exactly one retry. Versuch starts at 0, so the first refusal
            ' sets it to 1 and repeats the request, and the second refusal gives up.
            If InStr(DBValue, "Zugriff verweigert", CompareMethod.Text) > 0 Then
                If Versuch = 0 Then '1.Versuch

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_cfsetups: Verbindung zur MySQL-DB verweigert (1.Versuch)")
                    gvfs.Close()

                    Versuch = 1
                    Continue Do

                Else 'Versuch = 1

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_cfsetups: Verbindung zur MySQL-DB verweigert (letzter Versuch)")
                    gvfs.Close()
                    gvNewCfsetupsAvailable = False

                    Exit Function

                End If 'von: If Versuch = 0 Then
            Else

                ' Any answer that is not a refusal and not one of the errors above leaves the loop
                ' and is parsed below.
                Exit Do '= Loop wird verlassen

            End If

        Loop 'von: Do

        ' The server answer is handed to Splitten_cfsetups together with the positions 0 to 7.
        Splitten_cfsetups(DBValue, 0, 1, 2, 3, 4, 5, 6, 7)

        ' After the split, the flag simply reflects whether gvDT_Downloads_cfsetups holds any
        ' rows. For example, 3 rows give True and 0 rows give False.
        If gvDT_Downloads_cfsetups.Rows.Count > 0 Then
            gvNewCfsetupsAvailable = True
        Else
            gvNewCfsetupsAvailable = False
        End If

    End Function
End Module
