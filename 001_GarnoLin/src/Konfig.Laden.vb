' Runs the startup sequence of the main configuration form. It checks the OS and reads the server
' root from the registry, turning it into a UNC or local path. From that root it derives the
' update download folder, whether this PC is the server, and which directory layout (new or
' classic) is in use. It then loads per-site settings from an INI file under the public profile,
' adds one grid row per detected program, starts the auto-check timers, and finally shows the
' form. Results pass on through shared gv* globals, and later steps read values set by earlier
' ones, so the order of the steps matters.
Imports System.IO
Imports System.Net
Imports System.Security
Imports System.Threading
Imports System.Management
Imports Microsoft.Win32.TaskScheduler
Imports Microsoft.Win32
Imports Windows7.DesktopIntegration

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    Private Sub Konfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Kept hidden while the checks run; Startfenster's status label shows progress instead,
        ' and the form becomes visible only at the very end.
        Me.Visible = False

        ' Forces TLS 1.2 for all later connections in this process that go through
        ' ServicePointManager.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        ' When GetAllProcs returns True, End terminates the process at once, before any logging,
        ' tray icon or UI setup.
        If GetAllProcs() = True Then End

        abrunden(cmd_exit, 0, 0, 109, 44, 10)

        ' The CheckOS(".") result is matched case-insensitively; any name containing "XP" or
        ' "2003" ends the program after the message.
        gvBetriebssystem = CheckOS(".")
        If InStr(1, gvBetriebssystem, "XP", CompareMethod.Text) <> 0 _
                Or InStr(1, gvBetriebssystem, "2003", CompareMethod.Text) <> 0 Then
            MsgBox("Ihr installiertes Betriebssystem wird von diesem Programm nicht mehr unterstützt!" & vbCr &
                   "Bitte verwenden Sie mind. Windows Vista...", vbExclamation, "Falsches Betriebssystem")
            End
        End If

        gvCloseAllowed = True

        ' One log file per day: the name embeds Datum_drehen(Now), so every run on the same day
        ' appends to the same file.
        gvLogDateiname = Environ("PUBLIC") & "\QuaroZo\Log\CfDownloadManager\CfDownloadManager_" & Datum_drehen(Now) & ".log"

        ' The folder must exist before the first File.AppendText, which creates a missing file but
        ' not a missing directory.
        If Not System.IO.Directory.Exists(Environ("PUBLIC") & "\QuaroZo\Log\CfDownloadManager") Then
            Ordner_erstellen(Environ("PUBLIC") & "\QuaroZo\Log\CfDownloadManager")
        End If

        Me.Text = "QuaroZo Download Manager (Version " & Application.ProductVersion & ")"

        ' Each log write opens the file, writes and closes it again, so the log is not held open
        ' between steps.
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_Load: Programm wurde gestartet")
        gvfs.WriteLine(Now & "   Konfig_Load: Programmversion = " & Application.ProductVersion)
        gvfs.WriteLine(Now & "   Konfig_Load: OS = " & gvBetriebssystem & ", " & gvOSBits & " bit")
        gvfs.Close()

        Startfenster.lbl_Status.Text = "Status: Check CF ServerRoot"
        Me.Refresh()

        ' CF ServerRoot in vorhandener BDE ermitteln
        Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\QuaroZo\SharedVar", False)
        ' Opened read-only; a missing key and a missing value both end up as the same sentinel
        ' text, and that text later decides the fallback.
        If key IsNot Nothing Then
            gvCFServerroot = key.GetValue("CFServerRoot", "CFServerRoot existiert nicht in der Registry")
            key.Close()
        Else
            gvCFServerroot = "CFServerRoot existiert nicht in der Registry"
        End If

        ' A bare drive root such as "F:\" (length 3) or "F:" (length 2) is replaced by what
        ' DisplayUncPath returns for "F:"; a longer path like "F:\forum" is left as is.
        If (Mid(gvCFServerroot, 2, 2) = ":\" And Len(gvCFServerroot) = 3) _
                Or (Mid(gvCFServerroot, 2, 1) = ":" And Len(gvCFServerroot) = 2) Then
            gvCFServerroot = DisplayUncPath(Mid(gvCFServerroot, 1, 2))
        End If

        ' Both sentinel texts count as failure. The fallback applies only when this computer
        ' shares a forum folder that contains cfpgdata; the root then becomes \\COMPUTERNAME\forum
        ' and is written back to the registry with reg add, so later runs find it.
        If gvCFServerroot = "CFServerRoot existiert nicht in der Registry" _
                Or gvCFServerroot = "Netzlaufwerk von CFServerRoot kann nicht verifiziert werden" Then
            If IO.Directory.Exists("\\" & Environ("COMPUTERNAME") & "\forum\cfpgdata") Then
                gvCFServerroot = "\\" & Environ("COMPUTERNAME") & "\forum"
                Try
                    SyncShellCMD("reg add ""HKEY_LOCAL_MACHINE\SOFTWARE\QuaroZo\SharedVar"" /v CFServerRoot /t REG_SZ /d \\" _
                               & Environ("COMPUTERNAME") & "\forum /f")
                Catch ex As Exception
                    MsgBox("'CFServerRoot' konnte nicht korrekt in die Registry eingetragen werden." & vbCr &
                           "Bitte QuaroZo benachrichtigen!", MsgBoxStyle.MsgBoxSetForeground, "CFServerRoot fehlerhaft")
                End Try
            Else
                MsgBox("'CFServerRoot' konnte nicht korrekt aus der Registry geholt werden." & vbCr &
                       "Muss als UNC angegeben werden." & vbCr & vbCr &
                       "Bitte QuaroZo benachrichtigen!", MsgBoxStyle.MsgBoxSetForeground, "CFServerRoot fehlerhaft")
            End If
        Else
            ' A UNC root that names this computer, e.g. \\PC01\forum on PC01, is turned into its
            ' local path by GetLocalPathFromUNC, which reports through gvErrorGetLocalPath and
            ' gvLocalPath; on error the UNC form stays.
            If InStr(gvCFServerroot, "\\", CompareMethod.Text) > 0 And
                    InStr(gvCFServerroot, Environ("COMPUTERNAME"), CompareMethod.Text) > 0 Then
                GetLocalPathFromUNC(gvCFServerroot)
                If gvErrorGetLocalPath = False Then
                    gvCFServerroot = gvLocalPath
                End If
            End If
        End If

        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_Load: CFServerRoot = " & gvCFServerroot)
        gvfs.Close()

        ' Downloadverzeichniss CF Programm Updates
        gvDL_Verz = gvCFServerroot & "\### CF Programm Updates ###"
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_Load: Downloadsordner auf dem Server = " & gvDL_Verz)
        gvfs.Close()

        ' IsServer ?
        If Mid(gvDL_Verz, 1, 2) = "\\" Then
            ' Only a root that is still UNC counts as remote. A local root, including one
            ' converted above from a UNC path naming this computer, marks this PC as the server:
            ' root D:\forum gives D:\forum\### CF Programm Updates ###, so gvIsServer becomes
            ' True.
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: PC ist nicht der Server")
            gvfs.Close()
        Else
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: PC wurde als Server erkannt")
            gvfs.Close()
            gvIsServer = True
        End If

        ' alter Programm Updates Ordner
        If IO.Directory.Exists(Environ("PUBLIC") & "\Desktop\CF Programm Updates") Then
            ' The old updates folder on the public desktop is removed recursively; a failure is
            ' only logged and startup continues.
            Try
                System.IO.Directory.Delete(Environ("PUBLIC") & "\Desktop\CF Programm Updates", True)
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: alten Programm Updates Ordner gelöscht")
                gvfs.Close()
            Catch outerEx As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: Fehler beim Löschen des alten Programm Updates Ordner = " & outerEx.Message)
                gvfs.Close()
            End Try
        Else
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: alter Programm Updates Ordner nicht existent")
            gvfs.Close()
        End If

        Startfenster.lbl_Status.Text = "Status: Check Verzeichnisstruktur"
        Me.Refresh()

        ' Verzeichnisstruktur: alt/neu ?
        If File.Exists(gvCFServerroot & "\CFConfig\CFAppCfg.ini") Then
            ' With CFAppCfg.ini present, the layout is new when CFAppRoot contains CFPROG and
            ' CFDataRoot contains CFDATA. Empty or "?" values fall back to checking the folders.
            ' Any other values keep the classic layout, with the roots as read from the file.
            gvPathCfAppCfg = gvCFServerroot & "\CFConfig\CFAppCfg.ini"
            Try
                gvCFAppRoot = INI_Read("CFServerFolders", "CFAppRoot", gvPathCfAppCfg)
                gvCFDataRoot = INI_Read("CFServerFolders", "CFDataRoot", gvPathCfAppCfg)
                If InStr(UCase(gvCFAppRoot), "CFPROG", CompareMethod.Text) > 0 _
                        And InStr(UCase(gvCFDataRoot), "CFDATA", CompareMethod.Text) > 0 Then
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden -> neue Verzeichnisstruktur aus der Datei ausgelesen")
                    gvfs.Close()
                    gvVerz_struktur = "neu"
                Else
                    If gvCFAppRoot = "" Or gvCFAppRoot = "?" Or gvCFDataRoot = "" Or gvCFDataRoot = "?" Then
                        If System.IO.Directory.Exists(gvCFServerroot & "\cfprog") And System.IO.Directory.Exists(gvCFServerroot & "\cfdata") Then
                            Try
                                Dim dirCFPROG = New System.IO.DirectoryInfo(gvCFServerroot & "\cfprog")
                                ' Total size of all files under cfprog in MB, rounded. For
                                ' example, 150,000,000 bytes / 1024 / 1024 ≈ 143.05 → 143, which
                                ' is above 100 and so counts as the new layout; 100 MB or less
                                ' counts as classic.
                                Dim Size = Math.Round((From file In dirCFPROG.EnumerateFiles("*.*", SearchOption.AllDirectories)
                                                       Select file.Length).Sum / 1024 / 1024)
                                If Size > 100 Then
                                    ' ist wohl CFPROG
                                    gvfs = File.AppendText(gvLogDateiname)
                                    gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden, aber CFAppRoot & CFDataRoot fehlen bzw. haben keinen Wert. Ordner CFPROG & CFDATA existieren -> neue Verzeichnisstruktur")
                                    gvfs.Close()
                                    gvVerz_struktur = "neu"
                                    gvCFAppRoot = gvCFServerroot & "\cfprog"
                                    gvCFDataRoot = gvCFServerroot & "\cfdata"
                                Else
                                    gvfs = File.AppendText(gvLogDateiname)
                                    gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden, aber CFAppRoot & CFDataRoot fehlen bzw. haben keinen Wert. Ordner CFPROG & CFDATA existieren, sind aber zu klein  -> klassische Verzeichnisstruktur")
                                    gvfs.Close()
                                    gvVerz_struktur = "klassisch"
                                    gvCFAppRoot = gvCFServerroot
                                    gvCFDataRoot = gvCFServerroot
                                End If
                            Catch ex As Exception
                                ' If the size cannot be measured, the existing cfprog and cfdata
                                ' folders are taken as the new layout.
                                gvfs = File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden, aber CFAppRoot & CFDataRoot fehlen bzw. haben keinen Wert. Ordner CFPROG & CFDATA existieren, Fehler bei Größenermittlung -> neue Verzeichnisstruktur")
                                gvfs.Close()
                                gvVerz_struktur = "neu"
                                gvCFAppRoot = gvCFServerroot & "\cfprog"
                                gvCFDataRoot = gvCFServerroot & "\cfdata"
                            End Try
                        Else
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden, aber CFAppRoot & CFDataRoot fehlen bzw. haben keinen Wert. Ordner CFPROG & CFDATA existieren nicht -> klassische Verzeichnisstruktur")
                            gvfs.Close()
                            gvVerz_struktur = "klassisch"
                            gvCFAppRoot = gvCFServerroot
                            gvCFDataRoot = gvCFServerroot
                        End If
                    Else
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server gefunden -> klassische Verzeichnisstruktur aus der Datei ausgelesen")
                        gvfs.Close()
                        gvVerz_struktur = "klassisch"
                    End If
                End If
                ' Called in both branches only after the layout and roots are settled; its result
                ' gvPathDVmanager is logged below when it is not empty.
                GetPathDVmanager()
            Catch outerEx As Exception
                ' kann eigentlich nicht eintreten!
                ' hier höchstens für eine Fehlermeldung
            End Try
        Else
            ' Without CFAppCfg.ini both roots are the server root itself and gvPathCfAppCfg is
            ' empty.
            gvCFAppRoot = gvCFServerroot
            gvCFDataRoot = gvCFServerroot
            gvPathCfAppCfg = ""
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: CFAppCfg.ini auf Server nicht gefunden -> alte Verzeichnisstruktur")
            gvfs.Close()
            gvVerz_struktur = "klassisch"
            GetPathDVmanager()
        End If

        If gvPathDVmanager <> "" Then
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: DVmanager.ini = " & gvPathDVmanager)
            gvfs.Close()
        End If

        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_Load: CFAppRoot = " & gvCFAppRoot & ", CFDataRoot = " & gvCFDataRoot)
        gvfs.Close()

        ' GarnoLin.ini
        If File.Exists(Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") Then
            Try
                ' Every setting comes from the same per-machine INI. The first read or conversion
                ' that throws skips all remaining settings, including the label text, and only
                ' logs the failure.
                gvPraxis = INI_Read("GLOBAL", "Praxisname", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                gvOrt = INI_Read("GLOBAL", "Praxisort", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                ' The INI string is converted implicitly to CheckState, so it has to be numeric,
                ' such as 0 or 1.
                Chk_timer.CheckState = INI_Read("GLOBAL", "Automatisch", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                ' Dauer overrides the hour count in txt_std_check only when it is neither empty
                ' nor "?"; otherwise the designer value stays.
                If INI_Read("GLOBAL", "Dauer", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") <> "" And
                        INI_Read("GLOBAL", "Dauer", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") <> "?" Then
                    txt_std_check.Text = INI_Read("GLOBAL", "Dauer", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                End If
                If INI_Read("GLOBAL", "Support", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") <> "" And
                        INI_Read("GLOBAL", "Support", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") <> "?" Then
                    ' A Support value that is missing or "?" defaults to True.
                    gvSupport = INI_Read("GLOBAL", "Support", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                Else
                    gvSupport = True
                End If
                chk_start_logon.CheckState = INI_Read("GLOBAL", "StartLogon", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
                ' Ampersands are doubled because a Label shows a single & as a mnemonic underline
                ' instead of the character.
                Label_Praxis.Text = "für Praxis: " & Replace(gvPraxis, "&", "&&") & ", " & gvOrt
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: Praxis = " & gvPraxis & ", Ort = " & gvOrt)
                gvfs.Close()
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: GarnoLin.ini konnte nicht ausgelesen werden.")
                gvfs.Close()
            End Try
        Else
            ' First start without GarnoLin.ini: automatic checks and logon start are on by
            ' default.
            Chk_timer.Checked = True
            chk_start_logon.Checked = True
            ' Called directly because setting Checked raises CheckedChanged only when the value
            ' actually changes.
            chk_start_logon_CheckedChanged(sender, e)
            gvSupport = True
        End If

        ' App in Tray setzen
        With icon_app_tray
            ' The tray icon starts green and is made visible here, and its context menu is
            ' attached right after.
            .Icon = My.Resources.Resources.CF_DLMGR_Tray_Green
            .Text = "CF Download Manager"
            If Not .Visible Then .Visible = True
        End With

        icon_app_tray.ContextMenuStrip = ContextMenu_icon_tray

        '' installierte Praxisprogramme abhandeln
        Startfenster.lbl_Status.Text = "Status: Check Express"
        Me.Refresh()
        ' Each detected program adds one row, in this fixed order, with icon, name, version text
        ' and "Jetzt prüfen". The names, with their leading space, are matched exactly again in
        ' the folder loop below.
        If Check_EX() = True Then
            DGV_Installed.Rows.Add(My.Resources.Resources.mex, " dental/ortho Express", "Version: " & gvEXVersion, "", My.Resources.Resources._Nothing, True,
                                    "Jetzt prüfen", "", "")
        End If
        Startfenster.lbl_Status.Text = "Status: Check dental Vision"
        Me.Refresh()
        ' Check_DV reports through gvDV_installed instead of a return value.
        Check_DV()
        If gvDV_installed = True Then
            DGV_Installed.Rows.Add(My.Resources.Resources.dental_vision, " dental Vision", "Version: " & gvDVVersion, "", My.Resources.Resources._Nothing, True,
                                    "Jetzt prüfen", "", "")
        End If
        Startfenster.lbl_Status.Text = "Status: Check eArchiv"
        Me.Refresh()
        If Check_EA() = True Then
            DGV_Installed.Rows.Add(My.Resources.Resources.eArchiv_50, " eArchiv", "Version: " & gvEAVersion, "", My.Resources.Resources._Nothing, True,
                                    "Jetzt prüfen", "", "")
        End If
        Startfenster.lbl_Status.Text = "Status: Check Timer"
        Me.Refresh()
        If Check_ET() = True Then
            ' Only the variant "classic" gets the first icon and name pair; every other variant
            ' gets the second pair.
            If gvET_Variante = "classic" Then
                DGV_Installed.Rows.Add(My.Resources.Resources.express_timer, " express Timer", "Version: " & gvETVersion, "", My.Resources.Resources._Nothing, True,
                                        "Jetzt prüfen", "", "")
            Else
                DGV_Installed.Rows.Add(My.Resources.Resources.e_timer, " eTimer", "Version: " & gvETVersion, "", My.Resources.Resources._Nothing, True,
                                        "Jetzt prüfen", "", "")
            End If
        End If
        Startfenster.lbl_Status.Text = "Status: Check Organizer"
        Me.Refresh()
        If Check_EO() = True Then
            DGV_Installed.Rows.Add(My.Resources.Resources.express_organizer, " express Organizer", "Version: " & gvEOVersion, "", My.Resources.Resources._Nothing, True,
                                    "Jetzt prüfen", "", "")
        End If

        ' größe des dgv zentrieren
        DGV_Installed.Size = New Size(857, DGV_Installed.Rows.Count * 80 + 10)
        ' The grid height is 80 px per row plus 10, so 5 rows give 410 px; only with all five rows
        ' is the form itself enlarged to 940×776.
        If DGV_Installed.Rows.Count = 5 Then
            Me.Size = New Size(940, 776)
        End If

        ' checkboxen
        For i As Integer = 0 To DGV_Installed.Rows.Count - 1
            ' Marks every listed row for download by default.
            DGV_Installed(DGV_Installed.Columns("Download").Index, i).Value = True
        Next

        Startfenster.lbl_Status.Text = "Status: Check Postgres-Server"
        Me.Refresh()

        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_Load: Postgres-Server wird ermittelt")
        gvfs.Close()

        ' evtl. noch vorhandene QuaroZo.Commons.dll löschen
        If File.Exists(Application.StartupPath & "\QuaroZo.Commons.dll") Then System.IO.File.Delete(Application.StartupPath & "\QuaroZo.Commons.dll")

        ' Runs after the stale QuaroZo.Commons.dll is removed from the program folder.
        Check_Postgres()

        ' letzter Check
        If System.IO.File.Exists(Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini") Then
            ' Shows the stored LastCheck value; without the settings file the label keeps its
            ' designer text.
            Label_last_Check.Text = "Letzter Check: " & Module1.INI_Read("GLOBAL", "LastCheck", Environ("PUBLIC") & "\QuaroZo\CfDownloadManager\GarnoLin.ini")
        End If

        ' Timer starten
        If Chk_timer.Checked = True Then
            ' The interval is hours × 3,600,000 ms, so 24 gives 86,400,000. The product uses
            ' Integer arithmetic, so the hour count has to stay at or below 596; CInt rounds a
            ' fractional count, while the countdown below uses CDbl.
            Timer_auto_check.Enabled = True
            Timer_auto_check.Interval = CInt(txt_std_check.Text) * 3600000 ' msec * sec * min
            Timer_next_check.Enabled = True
            lbl_next_check.Visible = True
            ' Countdown start in seconds for lbl_next_check, e.g. 24 hours → 86,400.
            gvNextCheckIn = CDbl(txt_std_check.Text) * 3600 ' sec * min
        End If

        Startfenster.lbl_Status.Text = "Status: Check Updates-Ordner auf Desktop"
        Me.Refresh()
        ' Updates-Ordner auf Desktop ?
        For index As Integer = 0 To DGV_Installed.Rows.Count - 1
            ' A row gets the open-folder text only if its program's subfolder under gvDL_Verz
            ' holds at least one file at any depth; the first name checked gets a longer text than
            ' the other four.
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, index).Value = " dental/ortho Express" _
                    And IO.Directory.Exists(gvDL_Verz & "\Express") Then
                If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Express", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                    DGV_Installed(DGV_Installed.Columns("open_folder").Index, index).Value = "Updates- & Rundschreiben-Ordner öffnen"
                End If
            End If
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, index).Value = " dental Vision" _
                    And IO.Directory.Exists(gvDL_Verz & "\Dentvis") Then
                If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Dentvis", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                    DGV_Installed(DGV_Installed.Columns("open_folder").Index, index).Value = "Updates-Ordner öffnen"
                End If
            End If
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, index).Value = " eArchiv" _
                    And IO.Directory.Exists(gvDL_Verz & "\eArchiv") Then
                If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\eArchiv", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                    DGV_Installed(DGV_Installed.Columns("open_folder").Index, index).Value = "Updates-Ordner öffnen"
                End If
            End If
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, index).Value = " express Timer" _
                    And IO.Directory.Exists(gvDL_Verz & "\Timer") Then
                If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Timer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                    DGV_Installed(DGV_Installed.Columns("open_folder").Index, index).Value = "Updates-Ordner öffnen"
                End If
            End If
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, index).Value = " express Organizer" _
                    And IO.Directory.Exists(gvDL_Verz & "\Organizer") Then
                If My.Computer.FileSystem.GetFiles(gvDL_Verz & "\Organizer", FileIO.SearchOption.SearchAllSubDirectories, "*.*").Count > 0 Then
                    DGV_Installed(DGV_Installed.Columns("open_folder").Index, index).Value = "Updates-Ordner öffnen"
                End If
            End If
        Next

        Startfenster.lbl_Status.Text = ""
        Me.Refresh()

        GetServerAndForumFolder()

        ' The placeholder text means no server name is set, so the expanded view is shown. With no
        ' command-line arguments the collapsed view is used; otherwise the window starts
        ' minimized.
        If Postgreserver.Text = "Bitte den Postgre-Server angeben" Then
            btn_expand_Click2(sender, Nothing)
        Else
            If Command() = "" Then
                btn_collapse_Click2(sender, Nothing)
            Else
                ' Erst nach dem Anzeigen minimieren: Mono kann kein Fenster zeigen, das minimiert
                ' startet.
                Me.BeginInvoke(Sub() Me.WindowState = FormWindowState.Minimized)
            End If
        End If

        ' cfsetups\CFPackages löschen, wenn vorhanden bzw.
        ' cfsetups\MSRedists\IPv6 löschen, wenn vorhanden
        Try
            ' All three removals share one Try, so the first failure skips the rest and only its
            ' message is logged.
            If IO.Directory.Exists(gvCFServerroot & "\cfsetups\CFPackages") Then
                IO.Directory.Delete(gvCFServerroot & "\cfsetups\CFPackages", True)
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: 'cfsetups\CFPackages' wurde wunschgemäß gelöscht")
                gvfs.Close()
            End If

            If IO.Directory.Exists(gvCFServerroot & "\cfsetups\MSRedists\IPv6") Then
                IO.Directory.Delete(gvCFServerroot & "\cfsetups\MSRedists\IPv6", True)
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: 'cfsetups\MSRedists\IPv6' wurde wunschgemäß gelöscht")
                gvfs.Close()
            End If

            If File.Exists(gvCFServerroot & "\CFComm\CFComm_Setup.exe") Then
                File.Delete(gvCFServerroot & "\CFComm\CFComm_Setup.exe")
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Konfig_Load: 'CFComm\CFComm_Setup.exe' wurde wunschgemäß gelöscht")
                gvfs.Close()
            End If
        Catch exe As Exception
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Konfig_Load: " & exe.Message)
            gvfs.Close()
        End Try

        ' The form becomes visible only after every check is done, and the splash window is hidden
        ' at the same moment.
        Me.Visible = True
        Startfenster.Visible = False

    End Sub

End Class
