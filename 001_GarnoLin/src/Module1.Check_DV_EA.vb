' Detects whether the Dentvis and eArchiv components are installed and stores the results in
' module-wide globals: an installed flag, a variant ("sql" or "poet"), a product version and a
' database name. Check_DV_DVManagerINI and Check_DV_CfAppCfgINI are two alternative Dentvis
' detectors, reading the INI files at gvPathDVmanager and gvPathCfAppCfg through INI_Read. Each
' first classifies the variant from a Server entry, and only when that sets gvDV_installed does it
' resolve the version and database. Check_EA does the same for eArchiv from gvPathCfAppCfg and
' also returns its result. Those paths, gvCFAppRoot and gvLogDateiname must be set before any of
' these runs, and INI values that are empty or "?" are treated as absent throughout.
Imports System.IO

Partial Module Module1


    ''' <summary>
    ''' Declared without a return type and never assigning one, so it returns Nothing; callers must
    ''' read gvDV_installed, gvDVVariante, gvDVVersion and gvDVDB instead. Stage one classifies the
    ''' variant from [Standard] Server in DVManager.ini, and stage two resolves the version (and,
    ''' for sql, the database) only if stage one set gvDV_installed to True.
    ''' </summary>
    Private Function Check_DV_DVManagerINI()
        Dim a1 As String
        Dim a2 As String
        Dim CfAppCfgINI As String

        ' An empty path means the INI was not found; in that case only the installed flag is
        ' cleared and gvDVVariante keeps whatever value it had before.
        If gvPathDVmanager <> "" Then
            'Überprüfe Variante SQL
            a1 = "Standard"
            a2 = "Server"

            ' UCase plus CompareMethod.Text makes the match case-insensitive, and the tests run in
            ' the fixed order CFDBL, POET, LOCAL, so a Server value such as "cfdbl;poet" is
            ' classified as sql because the first match wins.
            If InStr(UCase(INI_Read(a1, a2, gvPathDVmanager)), "CFDBL", CompareMethod.Text) > 0 Then
                'CFDVManager.INI vorhanden, Suchkriterium erfüllt CFDBL -> Dentvis Variante SQL gefunden
                gvfs = File.AppendText(gvLogDateiname)
                ' Each log write opens the file in append mode (creating it if missing), writes
                ' one timestamped line and closes it again, so the shared gvfs writer never stays
                ' open between messages.
                gvfs.WriteLine(Now() & "   " & "Check_DV: DVSQL erkannt")
                gvfs.Close()
                gvDV_installed = True
                gvDVVariante = "sql"

            Else
                'CFDVManager.INI vorhanden, Suchkriterium nicht erfüllt CFDBL -> Dentvis Variante SQL oder LOCAL nicht gefunden
                'Prüfe auf Variante Poet.
                a2 = "Standard"
                ' The variable names are swapped compared to above, but INI_Read still receives
                ' section "Standard" and key "Server", so this reads the same entry again.
                a1 = "Server"
                If InStr(UCase(INI_Read(a2, a1, gvPathDVmanager)), "POET", CompareMethod.Text) > 0 Then
                    'CFDVManager.INI vorhanden, Suchkriterium erfüllt POET -> Dentvis Variante POET gefunden
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV: DV Poet erkannt")
                    gvfs.Close()
                    gvDV_installed = True
                    gvDVVariante = "poet"

                Else

                    a1 = "Standard"
                    a2 = "Server"
                    ' A LOCAL server entry is mapped to the poet variant as well, not to a
                    ' separate value.
                    If InStr(UCase(INI_Read(a1, a2, gvPathDVmanager)), "LOCAL", CompareMethod.Text) > 0 Then
                        'CFDVManager.INI vorhanden, Suchkriterium erfüllt LOCAL -> Dentvis Variante POET gefunden
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: DV Poet erkannt")
                        gvfs.Close()
                        gvDV_installed = True
                        gvDVVariante = "poet"

                    Else
                        'CFDVManager.INI vorhanden, Suchkriterium nicht erfüllt POET, ebensowenig SQL, also nicht verfügbar
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: DVManager.ini gefunden, aber keine Einträge für DV")
                        gvfs.Close()
                        gvDV_installed = False
                        ' A single space marks "no variant"; later code compares only against
                        ' "sql", so this value skips every database lookup.
                        gvDVVariante = " "
                    End If
                End If
            End If


        ElseIf gvPathDVmanager = "" Then
            'CFDVManager.INI nicht vorhanden, also nicht verfügbar
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now() & "   " & "Check_DV: DVManager.ini nicht gefunden")
            gvfs.Close()
            gvDV_installed = False
        End If

        'Produktversion ermitteln, sofern DV installiert
        If gvDV_installed = True Then
            'zuerst in CfAppCfg.ini prüfen, obwohl die Versionsinfo im DVManager.INI hinterlegt ist
            If gvPathCfAppCfg <> "" Then
                ' The version is taken from CfAppCfg.ini [DV] ProductVersion first; DVManager.ini
                ' [actual] ProductVersion is consulted only when this one is empty or "?".
                CfAppCfgINI = "DV"
                a2 = "ProductVersion"
                gvDVVersion = INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)

                ' Both an empty string and "?" count as a missing value here and in every other
                ' INI check of this module.
                If gvDVVersion = "" Or gvDVVersion = "?" Then

                    'CfAppCfg.ini vorhanden. Ist "ProdcutVersion" ein gültige Version?
                    If gvPathDVmanager <> "" Then
                        'DVManager.ini ist vorhanden
                        a1 = "actual"
                        a2 = "ProductVersion"
                        gvDVVersion = INI_Read(a1, a2, gvPathDVmanager)

                        If (gvDVVersion = "" Or gvDVVersion = "?") Then
                            'Keine Produktversion in DVManager.ini. Lese Version aus DVKernel.exe aus
                            If File.Exists(gvCFAppRoot & "\dentvis\bin\dvkernel.exe") Then
                                gvDVVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\dentvis\bin\dvkernel.exe").FileVersion
                            Else
                                gvDVVersion = "7.0.0.0"
                            End If
                        End If

                        'Suche Datenbankname für die Dentvis Mandanten Standard
                        If gvDVVariante = "sql" Then

                            'Suche Datenbankname für cfdv
                            Try
                                ' The database name is looked up only for the sql variant; for
                                ' poet gvDVDB keeps its previous value. A missing entry and an
                                ' exception from INI_Read both lead to the same fallback "cfdv",
                                ' logged with the same message.
                                CfAppCfgINI = "Standard"
                                a1 = "Base"
                                gvDVDB = INI_Read(CfAppCfgINI, a1, gvPathDVmanager)

                                If gvDVDB = "" Or gvDVDB = "?" Then
                                    'Kein DB - Eintrag in DVManager.ini gefunden
                                    gvfs = File.AppendText(gvLogDateiname)
                                    gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                                    gvfs.Close()
                                    gvDVDB = "cfdv"
                                End If
                            Catch ex As Exception
                                gvfs = File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                                gvfs.Close()
                                gvDVDB = "cfdv"
                            End Try

                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis DB =  " & gvDVDB)
                            gvfs.Close()
                        End If

                        ' Reasserted after the version and database steps, then logged with
                        ' whichever version source succeeded.
                        gvDV_installed = True
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis Version " & gvDVVersion & " installiert")
                        gvfs.Close()

                    Else
                        'DVManager.ini nicht vorhanden
                        gvDVVersion = " "
                        gvDVDB = ""

                        gvDV_installed = False
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis ist nicht installiert")
                        gvfs.Close()
                    End If

                Else
                    'CfAppCfg.ini vorhanden. ProdcutVersion" ist eine gültige Version, sofern DBManager.INI vorhanden.
                    If gvPathDVmanager <> "" Then
                        'aber, ist die Datenbank existent?

                        If gvDVVariante = "sql" Then
                            'Suche Datenbankname für cfdv
                            Try
                                ' Same [Standard] Base lookup and "cfdv" fallback as the branch
                                ' above; here it runs because the version already came directly
                                ' from CfAppCfg.ini.
                                a1 = "Standard"
                                CfAppCfgINI = "Base"
                                gvDVDB = INI_Read(a1, CfAppCfgINI, gvPathDVmanager)

                                If gvDVDB = "" Or gvDVDB = "?" Then
                                    'Kein DB - Eintrag in DVManager.ini gefunden
                                    gvfs = File.AppendText(gvLogDateiname)
                                    gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                                    gvfs.Close()
                                    gvDVDB = "cfdv"
                                End If
                            Catch ex As Exception
                                gvfs = File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                                gvfs.Close()
                                gvDVDB = "cfdv"
                            End Try

                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis DB =  " & gvDVDB)
                            gvfs.Close()
                        End If
                    Else
                        'DVManager.ini nicht vorhanden
                        gvDVVersion = " "
                        gvDVDB = ""
                        gvDV_installed = False
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis ist nicht installiert")
                        gvfs.Close()
                    End If

                    gvDV_installed = True
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis Version " & gvDVVersion & " installiert")
                    gvfs.Close()

                End If

            Else

                'CfAppCfg.ini fehlt also, prüfe DVManager.ini

                'Produktversion ermitteln
                If gvPathDVmanager <> "" Then

                    a1 = "actual"
                    a2 = "ProductVersion"
                    gvDVVersion = INI_Read(a1, a2, gvPathDVmanager)

                    If gvDVVersion = "" Or gvDVVersion = "?" Then
                        'DVManager.ini vorhanden, aber keine Produkttversion enthalten. Lese Version aus DVKernel.exe aus. Kann aber nicht schneller sein
                        If File.Exists(gvCFAppRoot & "\dentvis\bin\dvkernel.exe") Then
                            gvDVVersion = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\dentvis\bin\dvkernel.exe").FileVersion
                        Else
                            gvDVVersion = "7.0.0.0"
                        End If
                    End If

                    'Suche Datenbankname für die Dentvis Mandanten Standard
                    If gvDVVariante = "sql" Then

                        'Suche Datenbankname für cfdv
                        Try
                            a1 = "Standard"
                            a2 = "Base"
                            gvDVDB = INI_Read(a1, a2, gvPathDVmanager)

                            If gvDVDB = "" Or gvDVDB = "?" Then
                                'Kein DB - Eintrag in DVManager.ini gefunden
                                gvfs = File.AppendText(gvLogDateiname)
                                gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                                gvfs.Close()
                                gvDVDB = "cfdv"
                            End If
                        Catch ex As Exception
                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   " & "Check_DV: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                            gvfs.Close()
                            gvDVDB = "cfdv"
                        End Try

                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis DB =  " & gvDVDB)
                        gvfs.Close()
                    End If

                    gvDV_installed = True
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis Version " & gvDVVersion & " installiert")
                    gvfs.Close()
                Else
                    'Dentvis nicht installiert
                    gvDVVersion = " "
                    gvDV_installed = False
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis ist nicht installiert")
                    gvfs.WriteLine(Now() & "   " & "Check_DV: Dentvis DB =  " & gvDVDB)
                    gvfs.Close()

                End If
            End If


        End If

    End Function
    ''' <summary>
    ''' Alternative detector that takes everything from CfAppCfg.ini: the variant from [Standard.DV]
    ''' Server, the version from section [DV], and the database from [Standard.DV] Base. Like
    ''' Check_DV_DVManagerINI it has no return type and returns Nothing, so its results exist only
    ''' in the globals.
    ''' </summary>
    Private Function Check_DV_CfAppCfgINI()
        Dim CfAppCfgINI As String
        Dim a2 As String

        If gvPathCfAppCfg <> "" Then
            'gefunden, Suche Variante SQL
            CfAppCfgINI = "Standard.DV"
            a2 = "Server"
            ' Same CFDBL, POET, LOCAL order as in Check_DV_DVManagerINI; each test reads the entry
            ' again instead of reusing the first result.
            If InStr(UCase(INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)), "CFDBL", CompareMethod.Text) > 0 Then
                'CfAppCfg.ini vorhanden, Suchkriterium erfüllt CFDBL -> Dentvis Variante SQL gefunden
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: DVSQL erkannt")
                gvfs.Close()
                gvDV_installed = True
                gvDVVariante = "sql"

            Else


                'CfAppCfg.ini vorhanden, Suchkriterium nicht erfüllt CFDBL -> Dentvis Variante SQL oder LOCAL nicht gefunden
                'Prüfe auf Variante Poet.
                CfAppCfgINI = "Standard.DV"
                a2 = "Server"
                If InStr(UCase(INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)), "POET", CompareMethod.Text) > 0 Then
                    'CfAppCfg.ini vorhanden, Suchkriterium erfüllt POET -> Dentvis Variante POET gefunden
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: DV Poet erkannt")
                    gvfs.Close()
                    gvDV_installed = True
                    gvDVVariante = "poet"

                Else


                    CfAppCfgINI = "Standard.DV"
                    a2 = "Server"
                    If InStr(UCase(INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)), "LOCAL", CompareMethod.Text) > 0 Then
                        'CfAppCfg.ini vorhanden, Suchkriterium erfüllt LOCAL -> Dentvis Variante POET gefunden
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: DV Poet erkannt")
                        gvfs.Close()
                        gvDV_installed = True
                        gvDVVariante = "poet"

                    Else
                        'CfAppCfg.ini vorhanden, Suchkriterium nicht erfüllt POET, ebensowenig SQL, also nicht verfügbar
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: CfAppCfg.ini gefunden, aber keine Einträge für DV")
                        gvfs.Close()
                        gvDV_installed = False
                        gvDVVariante = " "
                    End If
                End If
            End If
        ElseIf gvPathCfAppCfg = "" Then
            'CfAppCfg.ini nicht vorhanden, also nicht verfügbar
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: CfAppCfg.ini nicht gefunden")
            gvfs.Close()
            gvDV_installed = False
        End If

        'Produktversion ermitteln, sofern DV installiert
        If gvDV_installed = True Then
            'In CfAppCfg.ini nachschauen
            CfAppCfgINI = "DV"
            a2 = "ProductVersion"
            ' Version chain: [DV] ProductVersion; if absent, [DV] Version and Revision joined
            ' together; if either of those is absent, ProductVersion once more with dots removed;
            ' and finally the placeholder "0000".
            gvDVVersion = INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)

            'Wenn nichts, versuche Version & Revision (V2.0)
            If gvDVVersion = "" Or gvDVVersion = "?" Then

                a2 = "DV"
                CfAppCfgINI = "ProductVersion"
                ' The argument variables are swapped, but they still resolve to section "DV" and
                ' key "ProductVersion", the same entry read just above.
                gvDVVersion = INI_Read(a2, CfAppCfgINI, gvPathCfAppCfg)


                If gvDVVersion = "" Or gvDVVersion = "?" Then


                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: ProductVersion existiert nicht, versuche Einträge von 'Version' & 'Revision'...")
                    gvfs.Close()

                    ' All four checks must pass before Version and Revision are used; any one of
                    ' them being empty or "?" moves on to the ProductVersion fallback. Each
                    ' INI_Read call reads the file again.
                    If INI_Read("DV", "Version", gvPathCfAppCfg) = "?" Or INI_Read("DV", "Version", gvPathCfAppCfg) = "" Or INI_Read("DV", "Revision", gvPathCfAppCfg) = "?" Or INI_Read("DV", "Revision", gvPathCfAppCfg) = "" Then

                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Einträge 'Version / Revision' in DVManager.ini nicht korrekt, versuche 'ProductVersion'...")
                        gvfs.Close()

                        If INI_Read("DV", "ProductVersion", gvPathCfAppCfg) = "?" Or INI_Read("DV", "ProductVersion", gvPathCfAppCfg) = "" Then

                            gvfs = File.AppendText(gvLogDateiname)
                            gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Eintrag 'ProductVersion' in DVManager.ini nicht korrekt, setze DV auf 0000")
                            gvfs.Close()
                            ' "0000" is stored when no source yields a version, keeping the
                            ' digits-only shape of the other results in this branch.
                            gvDVVersion = "0000"
                        Else


                            a2 = "DV"
                            CfAppCfgINI = "ProductVersion"
                            ' Replace with start 1 and count -1 strips every dot, so a
                            ' ProductVersion of "7.12.0" becomes "7120".
                            gvDVVersion = Replace(INI_Read(a2, CfAppCfgINI, gvPathCfAppCfg), ".", "", 1, -1, CompareMethod.Text)
                        End If
                    Else

                        CfAppCfgINI = "DV"
                        a2 = "Version"
                        ' Version and Revision are concatenated without a separator and a "0" is
                        ' appended: Version "7" and Revision "12" give "7120", the same shape as
                        ' the dot-stripped ProductVersion.
                        gvDVVersion = INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)
                        a2 = "DV"
                        CfAppCfgINI = "Revision"
                        gvDVVersion = gvDVVersion & INI_Read(a2, CfAppCfgINI, gvPathCfAppCfg) & "0"

                    End If
                End If


                'Suche Datenbankname für cfdv

                Try
                    ' Unlike Check_DV_DVManagerINI, the database name is looked up here for every
                    ' variant, poet included, with the same "cfdv" fallback on a missing value or
                    ' an exception.
                    CfAppCfgINI = "Standard.DV"
                    a2 = "Base"
                    gvDVDB = INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)

                    If gvDVDB = "" Or gvDVDB = "?" Then
                        'Kein DB - Eintrag in CfAppCfg.ini gefunden
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                        gvfs.Close()
                        gvDVDB = "cfdv"
                    End If
                Catch ex As Exception
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                    gvfs.Close()
                    gvDVDB = "cfdv"
                End Try

                ' The flag is set after the lookup, and the version and database are logged
                ' together.
                gvDV_installed = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Dentvis Version " & gvDVVersion & " installiert")
                gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Dentvis DB =  " & gvDVDB)
                gvfs.Close()

            Else
                'ProductVersion vorhanden

                Try
                    ' ProductVersion was found on the first read, so only the database name
                    ' remains to be resolved.
                    CfAppCfgINI = "Standard.DV"
                    a2 = "Base"
                    gvDVDB = INI_Read(CfAppCfgINI, a2, gvPathCfAppCfg)

                    If gvDVDB = "" Or gvDVDB = "?" Then
                        'Kein DB - Eintrag in CfAppCfg.ini gefunden
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                        gvfs.Close()
                        gvDVDB = "cfdv"
                    End If
                Catch ex As Exception
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Mandant 'Standard' nicht gefunden, mache mit DVDB = cfdv weiter")
                    gvfs.Close()
                    gvDVDB = "cfdv"
                End Try

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Dentvis DB =  " & gvDVDB)
                gvfs.Close()

                gvDV_installed = True
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_DV_CfAppCfgINI: Dentvis Version " & gvDVVersion & " installiert")
                gvfs.Close()

            End If
        End If

    End Function

    ''' <summary>
    ''' Reports eArchiv as installed only when CfAppCfg.ini has a usable [eArchiv] UpdateVersion,
    ''' and also fills gvEAVersion, gvEA_installed, gvEADB and gveakernel_version. True is returned
    ''' only on that success path. When gvPathCfAppCfg is empty nothing is assigned, so the Boolean
    ''' default False is returned and gvEA_installed keeps its earlier value.
    ''' </summary>
    Function Check_EA() As Boolean

        'Ermittle Update-Version, die evtl. schon installiert ist

        'Zuerst Version checken
        If gvPathCfAppCfg <> "" Then

            ' An exception from the read marks eArchiv as not installed, returns False and logs
            ' the exception message, so the database step below is skipped.
            Try
                Dim a1 As String = "eArchiv"
                Dim a2 As String = "UpdateVersion"
                gvEAVersion = INI_Read(a1, a2, gvPathCfAppCfg)

                If gvEAVersion = "" Or gvEAVersion = "?" Then
                    ' A single space stands for "no version", so the variable is never left empty
                    ' or "?".
                    gvEAVersion = " "
                    gvEA_installed = False


                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_EA: eArchiv ist nicht installiert")
                    gvfs.Close()
                    ' Assigning to the function name sets the return value without leaving the
                    ' function; execution continues below, where the database step is skipped
                    ' because gvEA_installed is False.
                    Check_EA = False
                    gvEA_installed = False
                Else
                    gvEA_installed = True


                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_EA: eArchiv Version " & gvEAVersion & " installiert")
                    gvfs.Close()
                    Check_EA = True
                    gvEA_installed = True
                End If

            Catch ex As Exception
                gvEAVersion = " "
                gvEA_installed = False

                Check_EA = False

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_EA: Fehler bei Prüfung auf Updateversion = " & ex.Message)
                gvfs.Close()

            End Try

            'Ermittle Mandanten Datenbank für eArchiv
            Dim a_1 As String
            ' The database name and kernel version are resolved only after a successful version
            ' check.
            If gvEA_installed = True Then


                Try
                    ' A missing entry and a failing read both fall back to "cfdv", the same
                    ' default used for Dentvis.
                    a_1 = "STANDARD.eArchiv"
                    Dim a2 As String = "Base"
                    gvEADB = INI_Read(a_1, a2, gvPathCfAppCfg)

                    If gvEADB = "" Or gvEADB = "?" Then
                        'Kein DB - Eintrag in CfAppCfg.ini gefunden
                        gvfs = File.AppendText(gvLogDateiname)
                        gvfs.WriteLine(Now() & "   " & "Check_EA: Mandant 'Standard' nicht gefunden, mache mit EADB = cfdv weiter")
                        gvfs.Close()
                        gvEADB = "cfdv"
                    End If

                Catch ex As Exception

                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_EA: Mandant 'Standard' nicht gefunden, mache mit EADB = cfdv weiter")
                    gvfs.Close()
                    gvEADB = "cfdv"
                End Try

                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now() & "   " & "Check_EA: eArchiv DB =  " & gvEADB)
                gvfs.Close()

                'Versionsinfo eAKernel.exe auslesen
                If File.Exists(gvCFAppRoot & "\dentvis\binEA\eAKernel.exe") Then
                    ' The eAKernel.exe file version is informational only; it goes to
                    ' gveakernel_version and the log and affects neither the return value nor
                    ' gvEA_installed.
                    gveakernel_version = FileVersionInfo.GetVersionInfo(gvCFAppRoot & "\dentvis\binEA\eAKernel.exe").FileVersion
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_EA: EAKernel-Version = " & gveakernel_version)
                    gvfs.Close()
                Else
                    ' Placeholder text stored when the executable does not exist under
                    ' gvCFAppRoot\dentvis\binEA.
                    gveakernel_version = "nicht ermittelbar"
                    gvfs = File.AppendText(gvLogDateiname)
                    gvfs.WriteLine(Now() & "   " & "Check_EA: EAKernel-Version = " & gveakernel_version)
                    gvfs.Close()
                End If

            End If

        Else

            ' Without a CfAppCfg.ini path the function only logs; gvEAVersion, gvEADB and
            ' gvEA_installed keep their previous values.
            gvfs = File.AppendText(gvLogDateiname)
            gvfs.WriteLine(Now() & "   " & "Check_EA: CfAppCfg.ini konnte nicht ermittelt werden")
            gvfs.Close()

        End If


    End Function

End Module
