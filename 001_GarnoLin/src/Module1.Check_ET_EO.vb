' Detects which timer and organizer installations are present and records their variant and
' version in module-level globals for the rest of the program. Check_ET first asks
' Check_ET_Variante whether the config INI at gvPathCfAppCfg, plus two server-side INI files,
' point to the variant it labels "eTimer". Otherwise it falls back to the "classic" detection,
' which takes the version from the INI key UpdateVersion or from the file version of an update
' executable. Check_EO follows the same INI-then-executable pattern for the organizer. Each
' outcome appends a timestamped line to gvLogDateiname through the shared writer gvfs, which is
' opened and closed every time.
Option Explicit On

Imports System.IO

Partial Module Module1


    Public Function Check_ET() As Boolean

        'erst checken, ob eTimer Standard, sonst ob classic installiert ist und Versionsverzeichnis ermitteln
        If gvPathCfAppCfg <> "" Then   'wenn cfappcfg.ini vorhanden ist
            ' Only a True from Check_ET_Variante selects the "eTimer" branch. That call also fills
            ' gvETimerDatabase as a side effect.
            If Check_ET_Variante() Then
                gvET_Variante = "eTimer"
                Try
                    ' Any gvOSBits value other than "32" is treated as 64-bit, so the executable
                    ' is then looked up under Program Files (x86).
                    If gvOSBits = "32" Then
                        If File.Exists("C:" & "\Program Files\QuaroZo\Cf.eTimer.exe") Then
                            gvETVersion = FileVersionInfo.GetVersionInfo("C:" & "\Program Files\QuaroZo\Cf.eTimer.exe").FileVersion
                            Check_ET = True
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   Check_ET: eTimer Version " & gvETVersion & " installiert")
                            gvfs.Close()
                        Else
                            gvETVersion = "0.0.0.0"
                            Check_ET = True
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   Check_ET: eTimer Version konnte nicht ermittelt werden, nehme Version 0.0.0.0")
                            gvfs.Close()
                        End If
                    Else
                        If File.Exists("C:" & "\Program Files (x86)\QuaroZo\Cf.eTimer.exe") Then
                            gvETVersion = FileVersionInfo.GetVersionInfo("C:" & "\Program Files (x86)\QuaroZo\Cf.eTimer.exe").FileVersion
                            Check_ET = True
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   Check_ET: eTimer Version " & gvETVersion & " installiert")
                            gvfs.Close()
                        Else
                            gvETVersion = "0.0.0.0"
                            Check_ET = True
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now & "   Check_ET: eTimer Version konnte nicht ermittelt werden, nehme Version 0.0.0.0")
                            gvfs.Close()
                        End If
                    End If
                Catch ex As Exception
                    gvETVersion = "0.0.0.0"
                    Check_ET = True
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_ET: eTimer Version konnte nicht ermittelt werden, nehme Version 0.0.0.0")
                    gvfs.Close()
                End Try
            Else
                ' On the classic path with a config INI, a stored UpdateVersion wins over probing
                ' files. An empty result or "?" from INI_Read counts as missing, so
                ' UpdateVersion=? falls through to the executable checks below.
                gvETVersion = INI_Read("ET", "UpdateVersion", gvPathCfAppCfg)
                If gvETVersion = "" Or gvETVersion = "?" Then
                    ' The public ini is tried first: its UpdatePath key gives the folder that must
                    ' hold ETUpdate.exe, and that file's FileVersion becomes the version. For
                    ' example, UpdatePath C:\X leads to C:\X\ETUpdate.exe.
                    If File.Exists(Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") _
                    And File.Exists(INI_Read("ExpressTimer", "UpdatePath", Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") & "\ETUpdate.exe") Then
                        gvETVersion = FileVersionInfo.GetVersionInfo(INI_Read("ExpressTimer", "UpdatePath", Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") & "\ETUpdate.exe").FileVersion
                        gvET_Variante = "classic"
                        Check_ET = True
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_ET: Timer Version " & gvETVersion & " installiert")
                        gvfs.Close()
                        ' Check_ET_Lizenz runs only after a classic detection succeeds, never on
                        ' the "eTimer" branch and never when nothing is found.
                        Check_ET_Lizenz()
                    ElseIf File.Exists(gvCFAppRoot & "\ExpressTimer\Update\ETUpdate.EXE") Then
                        gvETVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\ExpressTimer\Update\ETUpdate.EXE").FileVersion
                        gvET_Variante = "classic"
                        Check_ET = True
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_ET: Timer Version " & gvETVersion & " installiert")
                        gvfs.Close()
                        Check_ET_Lizenz()
                    Else
                        ' When nothing is found, the variant, version and result are all cleared
                        ' so no value from an earlier call remains.
                        gvET_Variante = ""
                        Check_ET = False
                        gvETVersion = ""
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_ET: Timer ist nicht installiert")
                        gvfs.Close()
                    End If
                Else
                    ' The INI version string is taken as it is, without checking that any updater
                    ' file exists.
                    gvET_Variante = "classic"
                    Check_ET = True
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_ET: Timer Version " & gvETVersion & " installiert")
                    gvfs.Close()
                    Check_ET_Lizenz()
                End If
            End If
        Else    'also cfappcfg.ini NICHT vorhanden
            ' Without a config INI the variant check is skipped entirely, so only classic
            ' detection is possible here. The same two file locations are tried in the same order
            ' as above.
            If File.Exists(Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") _
            And File.Exists(INI_Read("ExpressTimer", "UpdatePath", Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") & "\ETUpdate.exe") Then
                gvETVersion = FileVersionInfo.GetVersionInfo(INI_Read("ExpressTimer", "UpdatePath", Environ("PUBLIC") & "\QuaroZo\ExpressTimer\ExpressTimer.ini") & "\ETUpdate.exe").FileVersion
                gvET_Variante = "classic"
                Check_ET = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET: Timer Version " & gvETVersion & " installiert")
                gvfs.Close()
                Check_ET_Lizenz()
            ElseIf File.Exists(gvCFAppRoot & "\ExpressTimer\Update\ETUpdate.EXE") Then
                gvETVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\ExpressTimer\Update\ETUpdate.EXE").FileVersion
                gvET_Variante = "classic"
                Check_ET = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET: Timer Version " & gvETVersion & " installiert")
                gvfs.Close()
                Check_ET_Lizenz()
            Else
                gvET_Variante = ""
                Check_ET = False
                gvETVersion = ""
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET: Timer ist nicht installiert")
                gvfs.Close()
            End If
        End If

    End Function


    ''' <summary>
    ''' Returns True only when the config INI names both a timer database and a user-admin database,
    ''' and both eTimer.STANDARD.ini and MembershipProvider.STANDARD.ini exist under gvCFServerroot.
    ''' Every other combination returns False after logging which check stopped it.
    ''' </summary>
    Public Function Check_ET_Variante() As Boolean

        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Check_ET_Variante: Bestimme die Variante vom Timer")
        gvfs.Close()


        ' The timer database name is kept in the global gvETimerDatabase, so it stays set for
        ' later code even when the function later returns False.
        gvETimerDatabase = INI_Read("STANDARD.eTimer", "Database", gvPathCfAppCfg)
        If gvETimerDatabase = "" Or gvETimerDatabase = "?" Then     'eTimer-DB nicht in CfAppCfg.ini gefunden
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Check_ET_Variante: keinen Eintrag für den eTimer in der CfAppCfg.ini gefunden -> eTimer ist nicht installiert - checke jetzt express Timer...")
            gvfs.Close()
            Check_ET_Variante = False
            Exit Function
        Else    'eTimer-DB ist in CfAppCfg.ini gefunden
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now & "   Check_ET_Variante: eTimer-DB laut CfAppCfg.ini = " & gvETimerDatabase)
            gvfs.Close()
            ' The user database name is only logged and tested for presence; it is not kept after
            ' this function returns.
            Dim CfUserdb As String

            CfUserdb = INI_Read("STANDARD.CfUserAdmin", "Database", gvPathCfAppCfg)
            If CfUserdb = "" Or CfUserdb = "?" Then     'User-DB nicht in CfAppCfg.ini gefunden
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET_Variante: keinen Eintrag für die CF-User Datenbank in der CfAppCfg.ini gefunden -> eTimer ist nicht installiert - checke jetzt express Timer...")
                gvfs.Close()
                Check_ET_Variante = False
                Exit Function

            Else        'User-DB ist in CfAppCfg.ini gefunden

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_ET_Variante: CF-User-DB laut CfAppCfg.ini = " & CfUserdb)
                gvfs.Close()

                ' Both file checks must pass in this order; if the first file is absent, the
                ' second is never looked at.
                If File.Exists(gvCFServerroot & "\CFConfig\Cf.eTimer\eTimer.STANDARD.ini") Then     'wenn vorhanden -> is standard
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_ET_Variante: 'eTimer.STANDARD.ini' gefunden -> prüfe jetzt 'MembershipProvider.STANDARD.ini'")
                    gvfs.Close()

                    If File.Exists(gvCFServerroot & "\CFConfig\Cf.Utilities.User\MembershipProvider.STANDARD.ini") Then  'wenn diese vorhanden ist dann is es eTimer Classic
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_ET_Variante: 'MembershipProvider.STANDARD.ini' gefunden -> return TRUE")
                        gvfs.Close()
                        Return True
                    Else        ' die ini existiert nicht, also ET-Standard
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now & "   Check_ET_Variante: 'MembershipProvider.STANDARD.ini' NICHT gefunden -> return FALSE")
                        gvfs.Close()
                        Return False
                    End If
                Else    'wenn eTimer.STANDARD.ini nicht vorhanden ist -> ET war noch nie auf der Workstation installiert
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_ET_Variante: 'eTimer.STANDARD.ini' NICHT gefunden -> return FALSE")
                    gvfs.Close()
                    Return False

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirrors the classic timer detection for the organizer. With a config INI, the key
    ''' UpdateVersion in section EO is used unless it is empty or "?". Otherwise the file version of
    ''' EOUPDATE.EXE under gvCFAppRoot\CfExOrga\Setups is used. Returns False and clears gvEOVersion
    ''' when neither gives a value, and no license check follows.
    ''' </summary>
    Public Function Check_EO() As Boolean

        If gvPathCfAppCfg <> "" Then
            gvEOVersion = INI_Read("EO", "UpdateVersion", gvPathCfAppCfg)
            If gvEOVersion = "" Or gvEOVersion = "?" Then
                If File.Exists(gvCFAppRoot & "\CfExOrga\Setups\EOUPDATE.EXE") Then
                    gvEOVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\CfExOrga\Setups\EOUPDATE.EXE").FileVersion
                    Check_EO = True
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_EO: Organizer Version " & gvEOVersion & " installiert")
                    gvfs.Close()
                Else
                    Check_EO = False
                    gvEOVersion = ""
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now & "   Check_EO: Organizer ist nicht installiert")
                    gvfs.Close()
                End If
            Else
                ' As in Check_ET, a stored version is accepted without checking that the
                ' executable exists.
                Check_EO = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EO: Organizer Version " & gvEOVersion & " installiert")
                gvfs.Close()
            End If
        Else
            ' Without a config INI, only the executable probe is possible.
            If File.Exists(gvCFAppRoot & "\CfExOrga\Setups\EOUPDATE.EXE") Then
                gvEOVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\CfExOrga\Setups\EOUPDATE.EXE").FileVersion
                Check_EO = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EO: Organizer Version " & gvEOVersion & " installiert")
                gvfs.Close()
            Else
                Check_EO = False
                gvEOVersion = ""
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & "   Check_EO: Organizer ist nicht installiert")
                gvfs.Close()
            End If
        End If

    End Function


End Module
