' Holds the program's shared state as public module fields, plus helpers that read INI files,
' detect Windows and find installed products. Check_EX and Check_DV fill those fields from INI
' files and executable version info, and append what they find to the log file named by
' gvLogDateiname. Paths are built from gvLogDateiname, gvCFAppRoot, gvCFDataRoot, gvPathCfAppCfg
' and gvPathDVmanager, so these must be set before the checks run. Two DataSets with fixed column
' layouts are built when the module loads, to collect download links.
Imports System.IO
Imports System.Text
Imports System.Management
Imports System.Data
Imports QuaroZo.Commons
Imports Microsoft.Win32


Partial Module Module1

    ' hier global deklarieren:
    Public gvOSBits As String                ' = 32 bzw = 64
    ''' <summary>
    ''' The remaining fields carry state between routines, because module members are shared by
    ''' every caller. Most string fields start as Nothing until some routine assigns them.
    ''' </summary>
    Public gvBetriebssystem As String
    Public gvCFServerroot As String
    Public gvCFAppRoot As String
    Public gvCFDataRoot As String
    Public gvExpressDB As String
    Public gvPraxis As String
    Public gvOrt As String
    Public gvEXVersion As String
    Public gvDVVersion As String
    Public gvEAVersion As String
    Public gvETVersion As String
    Public gvEOVersion As String
    Public gvaktueller_Download As String
    Public gvakt_DL_IconTray As String
    Public gvPathCfAppCfg As String
    Public gvPathDVmanager As String
    Public gvsql_praxis As String
    Public gvsql_ort As String
    Public gvsql_ex_variante As String
    Public gvsql_ex_version As String
    Public gvsql_ex_dl As String
    Public gvsql_ex_dl_aktiv As String
    Public gvsql_dv_version As String
    Public gvsql_dv_dl As String
    Public gvsql_dv_dl_aktiv As String
    Public gvsql_ea_version As String
    Public gvsql_ea_dl As String
    Public gvsql_ea_dl_aktiv As String
    Public gvsql_et_version As String
    Public gvsql_et_dl As String
    Public gvsql_et_dl_aktiv As String
    Public gvsql_eo_version As String
    Public gvsql_eo_dl As String
    Public gvsql_eo_dl_aktiv As String
    Public gvsql_dlmgr_version As String
    Public gvsql_dlmgr_dl As String
    Public gvsql_dlmgr_dl_aktiv As String
    Public gvanschreiben As String
    Public gvDL_local_File_selfupdate As String
    Public gvEX_Lizenznr As String
    Public gvDV_Lizenznr As String
    Public gvdvkernel_version As String
    Public gvEA_Lizenznr As String
    Public gveakernel_version As String
    Public gvEX_Atemp As String
    Public gvET_ProgModule As String
    Public gvET_SN As String
    Public gvET_Code As String
    Public gvVerz_struktur As String
    Public gvDVVariante As String
    Public gvlast_downloaded_file As String
    Public gvEXDataPath As String
    Public gvEXUpdatePath As String
    Public gvComm_inst As String
    Public gvsql_ex_sws As DateTime
    Public gvsql_dv_sws As DateTime
    Public gvsql_ea_sws As DateTime
    Public gvsql_et_sws As DateTime
    Public gvsql_comm_sws As DateTime
    Public gvsql_eo_sws As DateTime
    Public gvLogDateiname As String
    Public gvZähler_found_inst_files As Integer
    Public XLocationStart As Integer
    Public YLocationStart As Integer
    Public XLocationActual As Integer
    Public YLocationActual As Integer
    Public gvCheck_manuell As String
    Public gvPostgresPwd As String
    Public gvPostgresUser As String
    Public gvPraxis_ID As String
    Public gvDVDB As String
    Public gvEADB As String
    Public gvPostgresPort As String
    Public gvhostname_dlmgr_aus_sql_db As String
    Public gvCloseAllowed As Boolean
    Public gvDo_Selfupdate As Boolean
    Public gvSelfupdate_available As Boolean
    Public gvEX_installed As Boolean
    Public gvDV_installed As Boolean
    Public gvEA_installed As Boolean
    Public gvDownload_canceled As Boolean
    Public gvDownload_cfsetups_canceled As Boolean
    Public gvEX_DL_Ordner_geleert As Boolean
    Public gvDV_DL_Ordner_geleert As Boolean
    Public gvEA_DL_Ordner_geleert As Boolean
    Public gvET_DL_Ordner_geleert As Boolean
    Public gvEO_DL_Ordner_geleert As Boolean
    Public gvET_Variante As String
    Public gvDownloadFailedLessFreeSpace As Boolean
    Public gvSupport As Boolean
    Public gvEXUpdateAvailable As Boolean
    Public gvDVUpdateAvailable As Boolean
    Public gvEAUpdateAvailable As Boolean
    Public gvETUpdateAvailable As Boolean
    Public gvEOUpdateAvailable As Boolean
    Public gvSchema_Ex_existiert As Boolean
    Public gvSchema_DV_existiert As Boolean
    Public gvSchema_EA_existiert As Boolean
    Public gvVerbindungsfehler_CheckPraxis_in_MySQL As Boolean
    Public gvPraxis_in_MySQL_vorhanden As Boolean
    Public gvVerbindungsfehler_Get_SQLData As Boolean
    ''' <summary>
    ''' Log writer that is reopened with File.AppendText and closed after each group of log lines,
    ''' so the log file is not held open between writes.
    ''' </summary>
    Public gvfs As StreamWriter
    Public gvNextCheckIn As Double
    Public gvDL_Verz As String
    Public gvLocalPath As String
    Public gvDBNameAndSize As String
    Public gvDL_Fertig As String
    Public gvETimerDatabase As String
    Public gvDownloadErrorCounter As Integer
    Public gvServername As String
    Public gvForumFolder As String
    Public gvServerIPAdress As String
    Public gvDR As DataRow
    Public gvHeute As DateTime
    Public gvDR_cfsetups As DataRow

    ''' <summary>
    ''' ANSI entry point that maps a local device name to its network path. The result goes into the
    ''' StringBuilder, and length is passed ByRef as the buffer size.
    ''' </summary>
    Public Declare Ansi Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal localName As String, ByVal remoteName As StringBuilder, ByRef length As Integer) As Integer

    ''' <summary>
    ''' Private declaration, reached only through INI_Write.
    ''' </summary>
    Private Declare Ansi Function INI_WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Private declaration, reached only through INI_Read, which supplies the buffer and the
    ''' default value.
    ''' </summary>
    Private Declare Ansi Function INI_GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Public gvDownload_active As Boolean = False
    Public gvDownload_cfsetups_active As Boolean = False
    Public gvPraxisnameHasChanged As String = ""
    Public gvUseSSL As Boolean = True
    Public gvDonwloadOnlyAnschreiben As Boolean = False
    Public gvErrorGetLocalPath As Boolean = False
    Public gvIsServer As Boolean = False
    Public gvExitInstall As Boolean = False
    Public gvHinweis_Download_cfsetups As New Hinweis_Download_cfsetups()
    Public gvHinweis_Speicherplatz As New Hinweis_Speicherplatz()
    ''' <summary>
    ''' Field initializers run in declaration order, so the DataSet must come before its table, the
    ''' table before its columns, and the columns before the DataView. Table "Links" gets the
    ''' columns Programm, Link and File.
    ''' </summary>
    Public gvDS_Downloads As New DataSet("Downloads")
    Public gvDT_Downloads As DataTable = gvDS_Downloads.Tables.Add("Links")
    Public gvDC_Programm As DataColumn = gvDT_Downloads.Columns.Add("Programm")
    Public gvDC_Link As DataColumn = gvDT_Downloads.Columns.Add("Link")
    Public gvDC_File As DataColumn = gvDT_Downloads.Columns.Add("File")
    Public gvview As New DataView(gvDS_Downloads.Tables("Links"))
    ''' <summary>
    ''' Second set for setup downloads. Table "Links_cfsetups" gets eight columns, and the DataView
    ''' gvview_cfsetups is created over it.
    ''' </summary>
    Public gvDS_Downloads_cfsetups As New DataSet("Downloads_cfsetups")
    Public gvDT_Downloads_cfsetups As DataTable = gvDS_Downloads_cfsetups.Tables.Add("Links_cfsetups")
    Public gvDC_Datei As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("Datei")
    Public gvDC_Version As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("Version")
    Public gvDC_PfadWeb As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("PfadWeb")
    Public gvDC_PfadServer As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("PfadServer")
    ''' <summary>
    ''' The column name is "NewVersion", not the field name. Lookups by name must use the column
    ''' names, including "Versionsvergleich" for gvDC_Dateivergleich.
    ''' </summary>
    Public gvDC_NewVersionAvailable As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("NewVersion")
    Public gvDC_FileSize As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("FileSize")
    Public gvDC_Zuordnung As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("Zuordnung")
    Public gvDC_Dateivergleich As DataColumn = gvDT_Downloads_cfsetups.Columns.Add("Versionsvergleich")
    Public gvview_cfsetups As New DataView(gvDS_Downloads_cfsetups.Tables("Links_cfsetups"))
    Public gvNewCfsetupsAvailable As Boolean = False

    Public Event BalloonTipClicked As EventHandler


    ''' <summary>
    ''' Blocks the calling thread. Seconds is converted to milliseconds, so Pause(3) sleeps 3000 ms.
    ''' Values above 2147483 overflow the Integer multiplication. No value is assigned to the
    ''' result, so it returns Nothing.
    ''' </summary>
    Public Function Pause(ByVal Seconds As Integer) As Object
        Seconds = Seconds * 1000
        System.Threading.Thread.Sleep(Seconds)
    End Function

    ''' <summary>
    ''' On Error Resume Next and the discarded API return value mean a failed write gives no sign to
    ''' the caller.
    ''' </summary>
    Public Function INI_Write(ByRef strBereich As String, ByRef strKey As String, ByRef strWert As String, ByRef strIniDatei As String) As Object
        On Error Resume Next
        INI_WritePrivateProfileString(strBereich, strKey, strWert, strIniDatei)
    End Function

    ''' <summary>
    ''' Reads one INI value into a 200-character buffer. The API copies at most 199 characters, so
    ''' longer values are cut. When the file, section or key is missing, the default "?" is
    ''' returned, which is why Check_EX tests for "?".
    ''' </summary>
    Public Function INI_Read(ByRef strBereich As String, ByRef strKey As String, ByRef strIniDatei As String) As String
        On Error Resume Next
        Dim sb As New StringBuilder(200)
        INI_GetPrivateProfileString(strBereich, strKey, "?", sb, 200, strIniDatei)
        INI_Read = sb.ToString()
    End Function

    ''' <summary>
    ''' Returns the Caption of the last Win32_OperatingSystem instance found by the WMI query on the
    ''' local machine. As a side effect it sets gvOSBits.
    ''' </summary>
    Public Function CheckOS(ByVal Computer As String) As String

        Dim OCQ As New ManagementObjectSearcher("root\CIMV2", _
                                                "SELECT * FROM Win32_OperatingSystem")

        For Each moInfo As ManagementObject In OCQ.Get()

            CheckOS = CStr(moInfo("Caption"))

        Next

        ' Dir returns the first entry in %windir%\Sysnative\, or "" when nothing is found there.
        ' An empty result sets "32" and any entry sets "64".
        If Dir(Environ("windir") & "\Sysnative\", FileAttribute.Normal) = "" Then
            ' Ordner existiert nicht - ist also 32-Bit-System
            gvOSBits = "32"
        Else
            gvOSBits = "64"     ' hier gehen wir davon aus, dass es ein  x64-System ist
        End If

    End Function

    ''' <summary>
    ''' Same WMI query as CheckOS, but without touching gvOSBits. Returns "" when the query yields
    ''' no instance.
    ''' </summary>
    Public Function getOs(ByVal Computer As String) As String
        Dim tempOS As String = ""
        Dim moSerachr As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_OperatingSystem")
        For Each moInfo As ManagementObject In moSerachr.Get()
            tempOS = CStr(moInfo("Caption"))
        Next
        Return tempOS
    End Function

    ''' <summary>
    ''' Works in three stages. First it finds the folder names for Express data and updates, then
    ''' the installed version, then the database name. It returns True and sets gvEX_installed when
    ''' a version source is found. Every outcome is also written to the log.
    ''' </summary>
    Public Function Check_EX() As Boolean

        Dim arrEX() As String
        Dim arrEX_u() As String

        Dim vartemp As Integer
        Dim nnn As String
        Dim uuu As String
        Dim q As String

        If File.Exists(Environ("PUBLIC") & "\QuaroZo\Express\cfex.ini") Then

            '##############################################################################
            '###  bis Version 2.99...  muss noch wegen der gvEXDataPath so geregelt sein!!!
            '##############################################################################


            nnn = "CFEX"
            ' The three scratch variables swap roles between INI_Read calls. Here nnn is the
            ' section, uuu the key and q the file. In the next block q is the section.
            uuu = "datendir"
            q = Environ("PUBLIC") & "\QuaroZo\Express\cfex.ini"

            ' Only the last path segment is kept. For example, a datendir of "D:\Praxis\Express2"
            ' splits into three parts, and arrEX(2) gives "Express2". A missing key yields "?" as
            ' the folder name.
            arrEX = Split(INI_Read(nnn, uuu, q), "\", -1, CompareMethod.Text)

            If arrEX.Count > 0 Then
                vartemp = arrEX.Count
                gvEXDataPath = arrEX(vartemp - 1)
            End If

            ' Section UPDATE, key updatedir. This is handled the same way as datendir, so
            ' gvEXUpdatePath also keeps only the last segment.
            q = "UPDATE"
            nnn = "updatedir"
            uuu = Environ("PUBLIC") & "\QuaroZo\Express\cfex.ini"

            arrEX_u = Split(INI_Read(q, nnn, uuu), "\", -1, CompareMethod.Text)

            If arrEX_u.Count > 0 Then
                vartemp = arrEX_u.Count
                gvEXUpdatePath = arrEX_u(vartemp - 1)
            End If

        Else
            ' Without cfex.ini both folder names default to "Express". The PMUP.exe and
            ' CFEXSQL.INI paths below are then built on that default.
            gvEXDataPath = "Express"
            gvEXUpdatePath = "Express"
        End If


        ' vor der CfIni...
        gvfs = File.AppendText(gvLogDateiname)
        ' The folder names are logged before the version lookup, so they appear in the log even
        ' when Express turns out not to be installed.
        gvfs.WriteLine(Now & "   Check_EX: Express Datenpfad: " & gvEXDataPath)
        gvfs.WriteLine(Now & "   Check_EX: Express Updatepfad: " & gvEXUpdatePath)
        gvfs.Close()

        ' Prüfe, ob Version in ini-Datei steht - muss, weil linux EX-Pfad lautet...
        If gvPathCfAppCfg <> "" Then

            ' The version is taken first from key UpdateVersion in section EX of the file at
            ' gvPathCfAppCfg.
            nnn = "EX"
            uuu = "UpdateVersion"

            gvEXVersion = INI_Read(nnn, uuu, gvPathCfAppCfg)

            ' An empty string, or INI_Read's "?" default for a missing key, both fall back to the
            ' file version of PMUP.exe.
            If gvEXVersion = "" Or gvEXVersion = "?" Then

                If File.Exists(gvCFAppRoot & "\" & gvEXUpdatePath & "\bin\PMUP.exe") Then
                    ' Version über EXE bestimmen
                    gvEXVersion = (FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\" & gvEXUpdatePath & "\bin\PMUP.exe").FileVersion)
                    ' In this branch Express counts as installed only when PMUP.exe exists under
                    ' gvCFAppRoot\<update folder>\bin.
                    gvEX_installed = True
                    Check_EX = True

                    ' Info in Logfile...
                    uuu = "SQLConnect"
                    nnn = "Database"
                    ' The database name comes from key Database in section SQLConnect of
                    ' Daten\CFEXSQL.INI, under the data root and data folder. It is "?" when
                    ' absent.
                    q = gvCFDataRoot & "\" & gvEXDataPath & "\Daten\CFEXSQL.INI"

                    gvExpressDB = INI_Read(uuu, nnn, q)

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_EX: Express Version " & gvEXVersion & " installiert")
                    gvfs.WriteLine(Now & "   Check_EX: Express-DB: " & gvExpressDB)
                    gvfs.Close()

                Else

                    gvEX_installed = False
                    ' When no version source is found, the result is False and gvEXVersion is
                    ' reset to "". Callers therefore see an empty version, not a value from an
                    ' earlier call.
                    Check_EX = False
                    gvEXVersion = ""

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_EX: Express ist nicht installiert")
                    gvfs.Close()

                End If

            Else
                ' Version über ini bestimmen
                gvEX_installed = True
                ' When the INI holds a version, installed is reported from that entry alone,
                ' without looking for PMUP.exe.
                Check_EX = True

                uuu = "SQLConnect"
                nnn = "Database"
                q = gvCFDataRoot & "\" & gvEXDataPath & "\Daten\CFEXSQL.INI"
                gvExpressDB = INI_Read(uuu, nnn, q)

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EX: Express Version " & gvEXVersion & " installiert")
                gvfs.WriteLine(Now & "   Check_EX: Express-DB: " & gvExpressDB)
                gvfs.Close()
            End If

        Else
            ' When gvPathCfAppCfg is empty, only the presence of PMUP.exe decides, just as in the
            ' fallback branch above.
            If File.Exists(gvCFAppRoot & "\" & gvEXUpdatePath & "\bin\PMUP.exe") Then
                ' Version über EXE bestimmen
                gvEXVersion = (FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\" & gvEXUpdatePath & "\bin\PMUP.exe").FileVersion)
                gvEX_installed = True
                Check_EX = True

                ' Info in Logfile...
                uuu = "SQLConnect"
                nnn = "Database"
                q = gvCFDataRoot & "\" & gvEXDataPath & "\Daten\CFEXSQL.INI"

                gvExpressDB = INI_Read(uuu, nnn, q)

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EX: Express Version " & gvEXVersion & " installiert")
                gvfs.WriteLine(Now & "   Check_EX: Express-DB: " & gvExpressDB)
                gvfs.Close()

            Else

                gvEX_installed = False
                Check_EX = False
                gvEXVersion = ""

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EX: Express ist nicht installiert")
                gvfs.Close()

            End If
        End If

    End Function

    ''' <summary>
    ''' Routes on gvPathDVmanager. The value "migriert" goes to Check_DV_CfAppCfgINI, any other
    ''' non-empty value goes to Check_DV_DVManagerINI, and an empty value means not installed. The
    ''' outcome is left in gvDV_installed and gvdvkernel_version.
    ''' </summary>
    Public Function Check_DV() As Boolean

        If gvPathDVmanager <> "" And gvPathDVmanager = "migriert" Then

            Check_DV_CfAppCfgINI()

        ElseIf gvPathDVmanager <> "" And gvPathDVmanager <> "migriert" Then

            Check_DV_DVManagerINI()

        ElseIf gvPathDVmanager = "" Then
            ' DVManager.INI nicht gefunden
            ' Laufwerk C: swapped ?
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Check_DV: DVManager.ini nicht gefunden")
            gvfs.Close()

            gvDV_installed = False
            ' Skips the kernel version lookup. gvdvkernel_version then keeps whatever value it
            ' already had.
            GoTo Ende
        End If

        ' Prüfe, ob dvkernel-Version verfügbar ist...
        If gvDV_installed = True Then

            ' dvkernel.exe - Version (sofern möglich)
            If File.Exists(gvCFAppRoot & "\dentvis\bin\dvkernel.exe") Then
                ' Version über EXE bestimmen
                gvdvkernel_version = (FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\dentvis\bin\dvkernel.exe").FileVersion)

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_DV: DVKernel-Version = " & gvdvkernel_version)
                gvfs.Close()
            Else
                ' A readable placeholder text replaces the version when dvkernel.exe is absent.
                ' The log entry keeps the same format in both cases.
                gvdvkernel_version = "nicht ermittelbar"

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_DV: DVKernel-Version = " & gvdvkernel_version)
                gvfs.Close()
            End If

        End If

' Jump target for the early exit when no DVManager path is known.
Ende:
    End Function

End Module
