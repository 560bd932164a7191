Imports System.Reflection
Imports System.Threading
Imports GarnoLin.Module1

''' <summary>
''' Downloads, Setup-Dateien, Installation und Selbst-Update gegen den Update-Server, über den Code
''' des Programms. Der Wartungsvertrag bleibt in Kraft: die Tests setzen gvsql_ex_sws selbst.
''' </summary>
Public Class DownloadTests
    Implements IClassFixture(Of UpdateServer)
    ''' <summary>
    ''' xUnit shares this one server fixture across every test in the class. Tests that swap its
    ''' data through MitServerdaten must call OhneServerdaten in a Finally, or the next test meets
    ''' the altered server.
    ''' </summary>
    Private ReadOnly server As UpdateServer
    ''' <summary>
    ''' The download folder inside the sample practice. Tests compare file sizes and file listings
    ''' here against the server's source files.
    ''' </summary>
    Private Shared ReadOnly Updates As String = Praxis.Root & "/forum/### CF Programm Updates ###"
    ''' <summary>
    ''' A sibling of Root rather than a folder inside it, so the Directory.Delete(Root) in
    ''' Praxis.Installieren does not remove the copied server data.
    ''' </summary>
    Private Shared ReadOnly Serverdaten As String = Praxis.Root & "-Server"

    Public Sub New(server As UpdateServer)
        Me.server = server
    End Sub

    ''' <summary>Die Beispielpraxis, geprüft; Express hat (vom Test gesetzt) einen gültigen Wartungsvertrag.</summary>
    Private Shared Function Geprüft() As Konfig
        ' Starten restores the window from the tray by default, so the check and the grid clicks
        ' below act on a visible window.
        Dim k = Praxis.Starten()
        Prüfen(k)
        ' The contract date is set and the versions are redrawn only after the first check has
        ' finished, so the grid is rebuilt with a contract running one year past today.
        Praxis.UI(Sub()
                      gvsql_ex_sws = Today.AddYears(1)
                      k.Versionen_anzeigen()
                  End Sub)
        Return k
    End Function

    Private Shared Sub Prüfen(k As Konfig)
        ' PerformClick returns while the check still runs in the background, which is why the next
        ' line polls.
        Praxis.UI(Sub() k.JetztPrüfenToolStripMenuItem.PerformClick())
        ' The check counts as finished once the main panel is enabled again and the setup download
        ' flag is cleared. Both are polled on the UI thread for up to 60 seconds, and a timeout
        ' fails the test.
        Assert.True(Praxis.Warten(Function() k.Panel_Main.Enabled AndAlso Not gvDownload_cfsetups_active))
    End Sub

    ''' <summary>Klickt den Link der Spalte in der Zeile des Programms und wartet, bis der Download fertig ist.</summary>
    Private Shared Sub Klicken(k As Konfig, spalte As String, programm As String)
        ' OnCellContentClick is protected on DataGridView. Invoking it through reflection raises
        ' CellContentClick as a real link click would, without any mouse input.
        Dim klick = GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Praxis.UI(Sub()
                      ' Rows are matched on the program name exactly as the grid shows it, leading
                      ' space included. First throws when no row matches, which fails the test.
                      Dim zeile = k.DGV_Installed.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells("Programmname").Value = programm).Index
                      klick.Invoke(k.DGV_Installed, {New DataGridViewCellEventArgs(k.DGV_Installed.Columns(spalte).Index, zeile)})
                  End Sub)
        ' Uses the same completion rule as Prüfen, but waits on the program download flag
        ' gvDownload_active instead of the setup flag.
        Assert.True(Praxis.Warten(Function() k.Panel_Main.Enabled AndAlso Not gvDownload_active))
    End Sub

    Private Shared Function Zelle(k As Konfig, spalte As String) As String
        ' Reads row 0 only, which is the Express row in the sample practice.
        Return Praxis.UI(Function() CStr(k.DGV_Installed.Item(spalte, 0).Value))
    End Function

    Private Shared Function Geöffnet() As String
        ' Tests read this log under the redirected APPDATA to see which PDFs were opened. When the
        ' log does not exist the function returns an empty string, so any Contains check on it
        ' fails.
        Dim log = Praxis.Root & "/appdata/SumatraPDF/SumatraPDF.log"
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    <Fact>
    Public Sub ProgrammUpdateLandetImOrdnerUndWirdGemeldet()
        Praxis.Installieren()
        Dim k = Geprüft()
        ' The answers are queued in order: the first modal window gets Yes and the next one gets
        ' OK.
        Praxis.Antworten(DialogResult.Yes, DialogResult.OK)
        Klicken(k, "Check", " dental/ortho Express")

        ' Equal lengths with the server's source file show that the installer arrived complete in
        ' the Express subfolder.
        Assert.Equal(FileLen(UpdateServer.Daten & "/files/Express/Express_Update_6.3.0.exe"), FileLen(Updates & "/Express/Express_Update_6.3.0.exe"))
        Assert.Contains("Anschreiben_Express_6.3.0_DE.pdf", Geöffnet())
        Assert.Contains("Alle Updates sind heruntergeladen.", Praxis.Meldungen.Last())
        ' Only the program-update reports are kept. The second-to-last must be the Start report
        ' and the last the End report carrying full=X.
        Dim meldungen = File.ReadAllLines(UpdateServer.Meldungen).Where(Function(z) z.Contains("updateart=Programm")).ToList()
        Assert.Contains(vbTab & "status=Start" & vbTab, meldungen(meldungen.Count - 2))
        Assert.Contains(vbTab & "status=Ende" & vbTab & "full=X", meldungen.Last())
        Assert.Equal("Updates- & Rundschreiben-Ordner öffnen", Zelle(k, "open_folder"))
        Assert.Equal("Update installieren", Zelle(k, "install"))
    End Sub

    <Fact>
    Public Sub InfoHoltNurDasAnschreiben()
        Praxis.Installieren()
        Dim k = Geprüft()
        Praxis.Antworten(DialogResult.Yes)
        Klicken(k, "Info", " dental/ortho Express")

        ' Every file under the update folder is listed recursively. Only the cover letter may
        ' appear, which shows that Info did not fetch the installer.
        Assert.Equal({"Anschreiben_Express_6.3.0_DE.pdf"}, Directory.GetFiles(Updates, "*", SearchOption.AllDirectories).Select(Function(f) Path.GetFileName(f)))
        Assert.Contains("Anschreiben_Express_6.3.0_DE.pdf", Geöffnet())
    End Sub

    <Fact>
    Public Sub AbbrechenLässtKeineDateiZurück()
        MitServerdaten(Sub(daten)
                           ' SetLength without writing gives a 1,073,741,824-byte file, which
                           ' keeps the download running long enough to cancel it partway. The L
                           ' suffix keeps the product in Long.
                           Using groß As New FileStream(daten & "/files/Express/Express_Update_6.3.0.exe", FileMode.Create)
                               groß.SetLength(1024L * 1024 * 1024)
                           End Using
                       End Sub)
        Try
            Dim k = Geprüft()
            Dim datei = Updates & "/Express/Express_Update_6.3.0.exe"
            Praxis.Antworten(DialogResult.Yes)
            Praxis.UI(Sub()
                          ' The Express row is clicked directly rather than through Klicken,
                          ' because that helper would wait for the download to end.
                          Dim zeile = 0
                          GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(k.DGV_Installed, {New DataGridViewCellEventArgs(k.DGV_Installed.Columns("Check").Index, zeile)})
                      End Sub)
            ' Waits until some bytes have arrived, so the cancel hits a download that is still
            ' running.
            Assert.True(Praxis.Warten(Function() File.Exists(datei) AndAlso FileLen(datei) > 0))
            ' Queued before the click so the window that the cancel click opens is answered with
            ' Yes.
            Praxis.Antworten(DialogResult.Yes)
            Praxis.UI(Sub() k.ToolStrip_btn_cancel.PerformClick())
            Assert.True(Praxis.Warten(Function() k.Panel_Main.Enabled AndAlso Not gvDownload_active))

            ' The partial file may be removed only after the download stops, so this polls for up
            ' to 10 seconds.
            Assert.True(Praxis.Warten(Function() Not File.Exists(datei), 10))
            Assert.True(gvDownload_canceled)
            Assert.Contains("cancel=X", File.ReadAllLines(UpdateServer.Meldungen).Last())
        Finally
            OhneServerdaten()
        End Try
    End Sub

    <Fact>
    Public Sub ZuWenigPlatzHältDenDownloadMitHinweisAuf()
        ' Größer als der freie Platz jeder Platte hier, doch dünn belegt
        MitServerdaten(Sub(daten)
                           Using groß As New FileStream(daten & "/files/cfsetups/CFSetupHelper.exe", FileMode.Create)
                               ' The product is 1,099,511,627,776 bytes. The Long suffix on the
                               ' first factor keeps the multiplication from overflowing Integer.
                               groß.SetLength(1024L * 1024 * 1024 * 1024)
                           End Using
                       End Sub)
        Try
            ' Uses Starten rather than Geprüft, because the OK answer must already be queued when
            ' the first check raises the space notice.
            Dim k = Praxis.Starten()
            Praxis.Antworten(DialogResult.OK)
            Prüfen(k)

            ' The notice form has no msgbox_text field, so Meldungen records its form name
            ' instead.
            Assert.Equal("Hinweis_Speicherplatz", Praxis.Meldungen.Last())
            Assert.False(File.Exists(Praxis.Root & "/forum/CFSETUPS/TOOLS/CFSetupHelper.exe"))
            ' The other setup file still arrives, so only the oversized file is held back.
            Assert.True(File.Exists(Praxis.Root & "/forum/CFSETUPS/CFServerTools.msi"))
            Assert.Contains("Schwellwert von 2048 MB unterschritten", File.ReadAllText(gvLogDateiname))
        Finally
            OhneServerdaten()
        End Try
    End Sub

    <Fact>
    Public Sub GeänderteSetupDateiKommtNeuAktuelleNicht()
        Praxis.Installieren()
        Dim tools = Praxis.Root & "/forum/CFSETUPS/TOOLS"
        ' A file the server does not list. After the second check it must be gone.
        Directory.CreateDirectory(tools)
        File.WriteAllText(tools & "/CFAltesTool.exe", "alt")
        Dim k = Praxis.Starten()
        Prüfen(k)
        Dim aktuell = Praxis.Root & "/forum/CFSETUPS/CFServerTools.msi"
        ' The last-write time of an unchanged setup file, kept to prove later that it was not
        ' downloaded again.
        Dim zeit = File.GetLastWriteTimeUtc(aktuell)
        File.WriteAllText(tools & "/CFSetupHelper.exe", "geändert")
        ' Waits more than one second so that a rewrite of the unchanged file would show a later
        ' last-write time.
        Thread.Sleep(1100)
        Prüfen(k)

        ' An equal length with the server copy shows the changed helper was replaced.
        Assert.Equal(FileLen(UpdateServer.Daten & "/files/cfsetups/CFSetupHelper.exe"), FileLen(tools & "/CFSetupHelper.exe"))
        Assert.Equal(zeit, File.GetLastWriteTimeUtc(aktuell))
        Assert.False(File.Exists(tools & "/CFAltesTool.exe"))

        ' Eine Zeile zum Löschen, deren Ordner es nicht gibt, löscht nichts im Wurzelordner.
        Dim wurzel = Path.Combine(Path.GetPathRoot(Environment.CurrentDirectory), "GarnoLinTest.exe")
        ' The file sits in the root of the current drive, which is where a missing folder could
        ' otherwise resolve to.
        File.WriteAllText(wurzel, "bleibt")
        Try
            ' Called directly on the UI thread with one hand-written line whose folder part,
            ' \Fehlt, does not exist.
            Praxis.UI(Sub() Splitten_cfsetups("GarnoLinTest.exe???1???https://d/GarnoLinTest.exe???1???\Fehlt???TOOLS???0???x?S?", 0, 1, 2, 3, 4, 5, 6, 7))
            Assert.True(File.Exists(wurzel))
        Finally
            File.Delete(wurzel)
        End Try
    End Sub

    <Fact>
    Public Sub InstallierenNurAmServerUndDannAlsInstalliertMarkiert()
        Praxis.Installieren()
        Dim k = Geprüft()
        Praxis.Antworten(DialogResult.Yes, DialogResult.OK)
        Klicken(k, "Check", " dental/ortho Express")
        Dim installer = Updates & "/Express/Express_Update_6.3.0.exe"
        ' Von einer früheren Installation
        File.WriteAllText(installer & ".installiert", "alt")

        ' As a client that is not the server, the install is refused with a message naming
        ' gvServername, and the installer stays in place.
        gvIsServer = False
        Praxis.Antworten(DialogResult.OK)
        Klicken(k, "install", " dental/ortho Express")
        Assert.Contains("Bitte installieren Sie das Update auf Ihrem Server!", Praxis.Meldungen.Last())
        Assert.Contains(gvServername, Praxis.Meldungen.Last())
        Assert.True(File.Exists(installer))

        gvIsServer = True
        ' Yes confirms the install and OK answers the antivirus notice that follows.
        Praxis.Antworten(DialogResult.Yes, DialogResult.OK)
        Klicken(k, "install", " dental/ortho Express")
        Assert.Equal("HinweisVirenschutz", Praxis.Meldungen.Last())
        ' The recorded Express version becomes 6.3.0 once the install runs.
        Assert.Equal("6.3.0", gvEXVersion)
        Assert.False(File.Exists(installer))
        ' After the install the installer is gone and only its .installiert marker remains.
        Assert.True(File.Exists(installer & ".installiert"))

        ' Ein anderer Ordner: ohne Frage gleich der Hinweis
        Directory.CreateDirectory(Updates & "/Sonst")
        ' Only Cancel is queued, because no question comes before the notice in this folder.
        Praxis.Antworten(DialogResult.Cancel)
        Praxis.UI(Sub() Check_inst_files("Sonst", 0, "install"))
        Assert.Equal("HinweisVirenschutz", Praxis.Meldungen.Last())
    End Sub

    <Fact>
    Public Sub SelbstUpdateAusDemInfobereichStartetNeuMitDenArgumenten()
        ' When started from the tray, the batch restarts the program with the test host's own
        ' arguments, placed after the quote that closes the exe path.
        Assert.Contains("GarnoLin.exe"" " & Command(), SelbstUpdate(True))
    End Sub

    <Fact>
    Public Sub SelbstUpdateAusDemFensterMeldetSichUndSchließtDasWartefenster()
        ' When started from the window, the exe path is followed directly by a line break, with no
        ' arguments.
        Assert.Contains("GarnoLin.exe""" & Environment.NewLine, SelbstUpdate(False))
        Assert.Contains("Es muss zuerst die neuste Version vom Download Manager", Praxis.Meldungen.Last())
    End Sub

    ''' <summary>
    ''' Der Server bietet den Download Manager 9.0.0.0 an: die Prüfung lädt ihn, schreibt Unzip.exe und die
    ''' Batch mit dem Pfad des Downloads, startet sie und schließt das Programm. Gibt die Batch zurück.
    ''' </summary>
    Private Function SelbstUpdate(imInfobereich As Boolean) As String
        MitServerdaten(Sub(daten)
                           Directory.CreateDirectory(daten & "/files/DLMGR")
                           File.WriteAllText(daten & "/files/DLMGR/GarnoLin_9.0.0.0.zip", "neue Version")
                           File.WriteAllLines(daten & "/programme.txt", File.ReadAllLines(daten & "/programme.txt").Select(Function(z) If(z.StartsWith("dlmgr|"), "dlmgr|9.0.0.0|1|DLMGR/GarnoLin_9.0.0.0.zip", z)))
                       End Sub)
        Try
            ' With imInfobereich True, the window is not restored and the check starts while the
            ' window is still in the tray.
            Dim k = Praxis.Starten(Not imInfobereich)
            ' Im Fenster erst der Hinweis, dann das Wartefenster, das das Programm selbst schließt
            If Not imInfobereich Then Praxis.Antworten(DialogResult.OK)
            Praxis.UI(Sub() k.JetztPrüfenToolStripMenuItem.PerformClick())
            ' The program closes its own window once it has started the batch.
            Assert.True(Praxis.Warten(Function() k.IsDisposed))

            Dim zip = Praxis.Root & "/temp\GarnoLin_9.0.0.0.zip"
            Assert.Equal("neue Version", File.ReadAllText(zip))
            Dim batch = File.ReadAllText(Praxis.Root & "/temp/GarnoLinUpdater.bat")
            Assert.Contains("Unzip.exe -o """ & zip & """ -d """ & Application.StartupPath & """", batch)
            Assert.True(File.Exists(Praxis.Root & "/windir/system32/Unzip.exe"))
            ' Polls until cmd.log under the redirected TEMP exists and names the batch, because
            ' the batch runs in another process.
            Assert.True(Praxis.Warten(Function() File.Exists(Praxis.Root & "/temp/cmd.log") AndAlso
                                          File.ReadAllText(Praxis.Root & "/temp/cmd.log").Contains("GarnoLinUpdater.bat")))
            Assert.Contains("GarnoLinUpdater.bat", File.ReadAllText(Praxis.Root & "/temp/cmd.log"))
            Return batch
        Finally
            ' Cleared so that later tests in the same process do not start with a pending
            ' self-update.
            gvDo_Selfupdate = False
            OhneServerdaten()
        End Try
    End Function

    ''' <summary>Die Beispielpraxis frisch, der Update-Server mit einer Kopie seiner Daten, die ändern anpasst.</summary>
    Private Sub MitServerdaten(ändern As Action(Of String))
        Praxis.Installieren()
        ' Copies the server data with overwrite, lets the caller change the copy, and then
        ' restarts the server on it.
        My.Computer.FileSystem.CopyDirectory(UpdateServer.Daten, Serverdaten, True)
        ändern(Serverdaten)
        server.Beenden()
        server.Starten(Serverdaten)
    End Sub

    ''' <summary>Der Update-Server wieder mit seinen eigenen Daten.</summary>
    Private Sub OhneServerdaten()
        ' The server is restarted on its own data before the copy is deleted, so it is no longer
        ' serving from that folder.
        server.Beenden()
        server.Starten()
        Directory.Delete(Serverdaten, True)
    End Sub
End Class
