Imports System.Reflection
Imports GarnoLin.Module1

''' <summary>
''' Der Start mit der Beispielpraxis, die Einstellungen, der Autostart und die Postgres-Prüfung, über
''' den Code des Programms.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Each row becomes "name|version" text in grid order, read on the UI thread.
    ''' </summary>
    Private Shared Function Zeilen(k As Konfig) As List(Of String)
        Return Praxis.UI(Function() k.DGV_Installed.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Programmname").Value & "|" & r.Cells("inst_version").Value)).ToList())
    End Function

    <Fact>
    Public Sub StartListetDieProgrammeDerPraxisUndSchreibtDasLog()
        Praxis.Installieren()
        ' The window is not restored, so it stays in the tray, which the check on the tray icon
        ' and hidden settings panel below confirms.
        Dim k = Praxis.Starten(wiederherstellen:=False)

        ' The names keep their leading space exactly as the grid shows them.
        Assert.Equal({" dental/ortho Express|Version: 6.2.0", " dental Vision|Version: 7.1.2", " eArchiv|Version: 3.4.1",
                      " express Timer|Version: 4.8.2", " express Organizer|Version: 2.3.0"}, Zeilen(k))
        Assert.True(Praxis.UI(Function() k.icon_app_tray.Visible AndAlso Not k.Panel_settings.Visible))
        ' CF as the user shows that the first login attempt succeeded, without falling back to
        ' CF2012.
        Assert.Equal("CF", gvPostgresUser)
        Dim log = File.ReadAllText(gvLogDateiname)
        Assert.Contains("Konfig_Load: CFServerRoot = " & Praxis.Root & "/forum", log)
        Assert.Contains("Check_Postgres: Postgres-Server aus EA ermittelt = LOCALHOST:5432", log)
    End Sub

    <Fact>
    Public Sub OhneBekanntenPostgresServerStartetDasFensterAufgeklappt()
        Praxis.Installieren()
        ' With both ini files deleted no Postgres server is known, so the field keeps its
        ' placeholder and Starten does not wait for the tray.
        File.Delete(Path.Combine(Praxis.Root, "forum", "dentvis", "DVManager.ini"))
        File.Delete(Path.Combine(Praxis.Root, "forum", "CFConfig", "CFAppCfg.ini"))
        Dim k = Praxis.Starten(wiederherstellen:=False)

        Assert.True(Praxis.UI(Function() k.Visible AndAlso k.Panel_settings.Visible AndAlso k.Postgreserver.Text = "Bitte den Postgre-Server angeben"))
    End Sub

    <Fact>
    Public Sub IniWerteGehenHinUndZurück()
        Dim datei = Praxis.Root & "\Ini\Test.ini"
        Directory.CreateDirectory(Path.Combine(Praxis.Root, "Ini"))
        INI_Write("Abschnitt", "Schlüssel", "Wert 1", datei)
        INI_Write("Abschnitt", "Zweiter", "Wert 2", datei)
        ' Section and key differ only in case from the first write. The reads below return Wert 3
        ' under yet another casing, so the write replaced the first value instead of adding a
        ' second one.
        INI_Write("ABSCHNITT", "schlüssel", "Wert 3", datei)

        Assert.Equal("Wert 3", INI_Read("abschnitt", "Schlüssel", datei))
        Assert.Equal("Wert 2", INI_Read("Abschnitt", "Zweiter", datei))
        ' "?" is returned for a missing key, a missing section and a missing file alike.
        Assert.Equal("?", INI_Read("Abschnitt", "Fehlt", datei))
        Assert.Equal("?", INI_Read("Fehlt", "Schlüssel", datei))
        Assert.Equal("?", INI_Read("Abschnitt", "Schlüssel", Praxis.Root & "\Ini\Fehlt.ini"))
    End Sub

    <Fact>
    Public Sub GespeicherteEinstellungenGeltenBeimNächstenStart()
        Praxis.Installieren()
        Dim k = Praxis.Starten()
        Praxis.UI(Sub()
                      k.btn_expand2.PerformClick()
                      k.txt_std_check.Text = "7"
                      k.Chk_timer.Checked = False
                      k.cmd_save_settings.PerformClick()
                  End Sub)
        Assert.True(Praxis.UI(Function() k.Lbl_save_messge.Visible))
        Assert.True(Praxis.Warten(Function() Not k.Lbl_save_messge.Visible, 10))

        ' A second Starten replaces the default form instance, so the values shown here come from
        ' the saved ini.
        k = Praxis.Starten()
        Assert.Equal("7", Praxis.UI(Function() k.txt_std_check.Text))
        Assert.False(Praxis.UI(Function() k.Chk_timer.Checked))
        Assert.Equal("LOCALHOST", INI_Read("GLOBAL", "Postgreserver", Praxis.Root & "/public\QuaroZo\CfDownloadManager\GarnoLin.ini"))
    End Sub

    ''' <summary>
    ''' Input above 10 clamps to 10, input below 3, empty input and non-numeric input become 3. For
    ''' example, "15" gives 10 and an interval of 10 × 3,600,000 = 36,000,000 ms.
    ''' </summary>
    <Theory>
    <InlineData("15", "10")>
    <InlineData("1", "3")>
    <InlineData("", "3")>
    <InlineData("5", "5")>
    <InlineData("drei", "3")>
    Public Sub StundenFeldBleibtZwischenDreiUndZehn(eingabe As String, erwartet As String)
        Dim k = Praxis.Laufend()
        ' OnLostFocus is protected, so reflection triggers the field's validation without a real
        ' change of focus.
        Dim verlassen = GetType(Control).GetMethod("OnLostFocus", BindingFlags.NonPublic Or BindingFlags.Instance)
        Praxis.UI(Sub()
                      k.Chk_timer.Checked = True
                      k.txt_std_check.Text = eingabe
                      verlassen.Invoke(k.txt_std_check, {EventArgs.Empty})
                  End Sub)
        Assert.Equal(erwartet, Praxis.UI(Function() k.txt_std_check.Text))
        Assert.Equal(CInt(erwartet) * 3600000, Praxis.UI(Function() k.Timer_auto_check.Interval))
    End Sub

    <Fact>
    Public Sub StartBeiAnmeldungLegtDieAufgabeAnUndEntferntSie()
        Dim k = Praxis.Laufend()
        Dim aufgaben = Path.Combine(Praxis.Root, "tasks.txt")
        Praxis.UI(Sub() k.chk_start_logon.Checked = False)
        ' TASKSCHEDULER_FILE points at tasks.txt under Root, so the scheduled task shows up as a
        ' line in that file.
        Assert.DoesNotContain("VelbeNix", File.ReadAllText(aufgaben))

        Praxis.UI(Sub() k.chk_start_logon.Checked = True)
        ' Single fails unless exactly one task line exists, so checking the box twice must not add
        ' duplicates.
        Dim aufgabe = File.ReadAllLines(aufgaben).Single(Function(z) z.StartsWith("VelbeNix"))
        Assert.Contains("Logon", aufgabe)
        Assert.Contains("GarnoLin.exe"" task", aufgabe)
    End Sub

    <Fact>
    Public Sub BeendenNimmtDasSymbolAusDemInfobereichMit()
        Dim k = Praxis.Laufend()
        Praxis.UI(Sub() k.BeendenToolStripMenuItem.PerformClick())

        Assert.True(Praxis.UI(Function() k.IsDisposed AndAlso Not k.icon_app_tray.Visible))
    End Sub

    <Fact>
    Public Sub CheckPostgresFälltAufCF2012ZurückUndMeldetEinenFehlendenServer()
        Dim k = Praxis.Laufend()
        Try
            ' A wrong password for CF forces Check_Postgres to fall back to the CF2012 login.
            Psql("ALTER ROLE ""CF"" PASSWORD 'falsch'")
            Assert.True(Praxis.UI(Function() Check_Postgres()))
            Assert.Equal("CF2012", gvPostgresUser)
        Finally
            ' The password is restored in Finally so that later tests can still log in as CF.
            Psql("ALTER ROLE ""CF"" PASSWORD '<CF_PASSWORD>'")
        End Try

        ' With all three installed flags cleared, the check uses the server typed into the field,
        ' and port 1 makes the connection fail.
        gvEX_installed = False : gvDV_installed = False : gvEA_installed = False
        Try
            Praxis.UI(Sub() k.Postgreserver.Text = "localhost")
            gvPostgresPort = "1"
            Assert.False(Praxis.UI(Function() Check_Postgres()))
            Assert.Equal("Fehler: Verbindungsfehler zu Postgres", Praxis.UI(Function() k.lbl_fehler_check.Text))
        Finally
            ' Opens a new Konfig so that later tests calling Laufend do not get this altered
            ' window.
            Praxis.Starten()
        End Try
    End Sub

    Private Shared Sub Psql(sql As String)
        ' Double quotes in the SQL are backslash-escaped so that the whole statement stays a
        ' single -c argument to psql, which runs as the postgres user.
        Dim p = Process.Start(New ProcessStartInfo("runuser", "-u postgres -- psql -q -c """ & sql.Replace("""", "\""") & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub
End Class
