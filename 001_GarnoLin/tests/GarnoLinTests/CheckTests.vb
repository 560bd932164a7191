Imports System.Drawing
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports GarnoLin.Module1

''' <summary>
''' Der Update-Server (stubs/UpdateServer) mit seinen Daten, für die Tests einer Klasse gestartet.
''' </summary>
Public Class UpdateServer
    Implements IDisposable
    ''' <summary>
    ''' Two folders above the sample practice; both the stub's executable and its data folder are
    ''' found relative to this root.
    ''' </summary>
    Private Shared ReadOnly Wurzel As String = Path.GetFullPath(Path.Combine(Praxis.Sample, "..", ".."))
    ''' <summary>
    ''' Process of the running stub server; Starten replaces it and Beenden kills it.
    ''' </summary>
    Private server As Process

    ''' <summary>
    ''' xUnit builds this fixture once for CheckTests through IClassFixture, so one server runs for
    ''' all tests of that class.
    ''' </summary>
    Public Sub New()
        Starten()
    End Sub

    ''' <summary>
    ''' Default data folder, used whenever Starten is called without its own folder.
    ''' </summary>
    Public Shared ReadOnly Daten As String = Wurzel & "/stubs/UpdateServer/data"
    ''' <summary>
    ''' Passed to the stub as its second argument, in the system temp folder.
    ''' </summary>
    Public Shared ReadOnly Meldungen As String = Path.GetTempPath() & "GarnoLinTests-Meldungen.log"

    ''' <summary>
    ''' Fails the test at once if port 443 already answers, because the tests would otherwise reach
    ''' a server that is not this stub. It then polls every 100 ms, up to 100 times (about 10
    ''' seconds), until the port accepts. If the port never opens, it returns without error and the
    ''' later asserts fail instead.
    ''' </summary>
    Public Sub Starten(Optional datenordner As String = Nothing)
        Assert.False(Offen(), "Port 443 ist schon belegt")
        ' Both paths are quoted so folders containing spaces still reach mono as single arguments.
        server = Process.Start(New ProcessStartInfo("mono", """" & Wurzel & "/stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe"" """ &
                                                    If(datenordner, Daten) & """ """ & Meldungen & """") With {.UseShellExecute = False})
        For i = 1 To 100
            If Offen() Then Return
            Thread.Sleep(100)
        Next
    End Sub

    Private Shared Function Offen() As Boolean
        Try
            Using c As New TcpClient("127.0.0.1", 443)
            End Using
            Return True
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Also serves as Dispose, so xUnit stops the server after the class's last test. WaitForExit
    ''' lets port 443 be free before Starten runs again.
    ''' </summary>
    Public Sub Beenden() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

''' <summary>
''' Die Prüfung auf Updates gegen den Update-Server, über den Code des Programms.
''' </summary>
Public Class CheckTests
    Implements IClassFixture(Of UpdateServer)
    ''' <summary>
    ''' Shared by every test in the class; OhneServerZeigtDerTimerDenVerbindungsfehler stops it and
    ''' must start it again.
    ''' </summary>
    Private ReadOnly server As UpdateServer

    Public Sub New(server As UpdateServer)
        Me.server = server
    End Sub

    ''' <summary>Die Beispielpraxis unter diesem Namen in GarnoLin.ini, ohne Praxis-ID in den Datenbanken.</summary>
    Private Shared Function Starten(name As String, Optional wiederherstellen As Boolean = True) As Konfig
        ' The ini is written before Praxis.Starten, so the practice name chosen by the test is in
        ' place when the program starts.
        Praxis.Installieren()
        Directory.CreateDirectory(Praxis.Root & "/public/QuaroZo/CfDownloadManager")
        File.WriteAllLines(Praxis.Root & "/public/QuaroZo/CfDownloadManager/GarnoLin.ini", {"[GLOBAL]", "Praxisname=" & name, "Praxisort=Musterstadt", "Automatisch=1", "Dauer=3", "StartLogon=0"})
        Dim k = Praxis.Starten(wiederherstellen)
        ' With all three schema flags True, Delete_cf_praxisident leaves no ID that
        ' Praxisident_lesen can find, as PraxisIdentWirdInDenDatenbankenAngelegtUndGeändert
        ' checks. Each check test therefore starts without a stored practice ID.
        Praxis.UI(Sub()
                      gvSchema_Ex_existiert = True : gvSchema_DV_existiert = True : gvSchema_EA_existiert = True
                      Delete_cf_praxisident()
                  End Sub)
        Return k
    End Function

    ''' <summary>
    ''' Joins each grid row as "Programmname|available_version|Check", so a whole grid is compared
    ''' with one Assert. An empty version gives "||", as in UnbekanntePraxisBekommtKeineVersionen.
    ''' </summary>
    Private Shared Function Zeilen(k As Konfig) As List(Of String)
        Return Praxis.UI(Function() k.DGV_Installed.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Programmname").Value & "|" & r.Cells("available_version").Value & "|" & r.Cells("Check").Value)).ToList())
    End Function

    ''' <summary>
    ''' The tray icon's state is read from the pixel at (8, 8) as ARGB, e.g. (230, 200, 0) after a
    ''' check that found updates it could not download, and (200, 0, 0) after a connection failure.
    ''' </summary>
    Private Shared Function Farbe(k As Konfig) As Integer
        Return Praxis.UI(Function() k.icon_app_tray.Icon.ToBitmap().GetPixel(8, 8).ToArgb())
    End Function

    <Fact>
    Public Sub JetztPrüfenZeigtDieVersionenDesServersUndWarumNichtsHerunterzuladenIst()
        Dim k = Starten("Zahnarztpraxis Dr. Beispiel")
        ' OnCellContentClick is protected, so it is called through reflection with the index of
        ' the "Check" column and row 0, like a click on the first row's check cell.
        Dim klick = GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim fehler = Praxis.UI(Function()
                                   klick.Invoke(k.DGV_Installed, {New DataGridViewCellEventArgs(k.DGV_Installed.Columns("Check").Index, 0)})
                                   Return k.lbl_fehler_check.Text
                               End Function)

        Assert.Equal("Fehler: Download nicht möglich - kein gültiger Wartungsvertrag für dental/ortho Express, eArchiv", fehler)
        Assert.Equal({" dental/ortho Express|verfügbar: 6.3.0|Jetzt prüfen", " dental Vision|aktuell     |Jetzt prüfen", " eArchiv|verfügbar: 3.5.0|Jetzt prüfen",
                      " express Timer|aktuell     |Jetzt prüfen", " express Organizer|aktuell     |Jetzt prüfen"}, Zeilen(k))
        Assert.Equal(Color.FromArgb(230, 200, 0).ToArgb(), Farbe(k))
        ' The enabled menu item and a label changed from its starting text show that a check
        ' actually ran.
        Assert.True(Praxis.UI(Function() k.LinksDerUpdatesAnzeigenToolStripMenuItem.Enabled AndAlso k.Label_last_Check.Text <> "Letzter Check:"))
        Dim id As String = ""
        ' Starten removed the ID, so finding 100001 here shows that the check itself stored it.
        Assert.True(Praxis.UI(Function() k.Praxisident_lesen(gvExpressDB, id)))
        Assert.Equal("100001", id)
        ' The helper file is checked only after Warten sees Panel_Main enabled again.
        Assert.True(Praxis.Warten(Function() k.Panel_Main.Enabled))
        Assert.True(File.Exists(Praxis.Root & "/forum/CFSETUPS/TOOLS/CFSetupHelper.exe"))
    End Sub

    <Fact>
    Public Sub UnbekanntePraxisBekommtKeineVersionen()
        ' A name for which the stub's data holds no practice.
        Dim k = Starten("Praxis ohne Vertrag")
        Dim fehler = Praxis.UI(Function()
                                   k.JetztPrüfenToolStripMenuItem.PerformClick()
                                   Return k.lbl_fehler_check.Text
                               End Function)

        Assert.Equal("Fehler: Die Praxis ist in der Update-Datenbank nicht vorhanden", fehler)
        Assert.False(gvPraxis_in_MySQL_vorhanden)
        ' No row gets an available version; every row keeps only its check link.
        Assert.All(Zeilen(k), Sub(z) Assert.EndsWith("||Jetzt prüfen", z))
    End Sub

    <Fact>
    Public Sub OhneServerZeigtDerTimerDenVerbindungsfehler()
        Dim k = Starten("Zahnarztpraxis Dr. Beispiel", wiederherstellen:=False)
        ' The server is stopped after the program has started, so the timer's check meets a closed
        ' port. The Finally block restarts it so the shared fixture serves the remaining tests.
        server.Beenden()
        Try
            ' OnTick is protected; invoking it runs the timer's tick handler once without waiting
            ' for its interval.
            Dim timer = GetType(System.Windows.Forms.Timer).GetMethod("OnTick", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.True(Praxis.UI(Function()
                                      timer.Invoke(k.Timer_auto_check, {EventArgs.Empty})
                                      Return Application.OpenForms.OfType(Of Verbindungsfehler).Any()
                                  End Function))
            Assert.True(gvVerbindungsfehler_CheckPraxis_in_MySQL)
            Assert.Equal(Color.FromArgb(200, 0, 0).ToArgb(), Farbe(k))
            ' The timer is still enabled after the failure, so later automatic checks are not
            ' lost.
            Assert.True(Praxis.UI(Function() k.Timer_auto_check.Enabled))
        Finally
            server.Starten()
        End Try
    End Sub

    ''' <summary>
    ''' Each row gives the activation flag, days from today to the contract end, the expected check
    ''' cell and the expected error. Only Express gets "9.0"; the other programs get versions equal
    ''' to gvDVVersion and its siblings, so only the first row varies. Example: "1" with -1
    ''' (contract ended yesterday) keeps "Jetzt prüfen" and reports the contract error.
    ''' </summary>
    <Theory>
    <InlineData("1", 1, "Herunterladen...", "")>
    <InlineData("1", -1, "Jetzt prüfen", "Fehler: Download nicht möglich - kein gültiger Wartungsvertrag für dental/ortho Express")>
    <InlineData("0", 1, "Jetzt prüfen", "Fehler: Download nicht möglich - nicht freigegeben: dental/ortho Express")>
    Public Sub HerunterladenNurMitFreigabeUndGültigemVertrag(aktiv As String, tage As Integer, link As String, fehler As String)
        Dim k = Praxis.Laufend()
        gvsql_ex_version = "9.0" : gvsql_dv_version = gvDVVersion : gvsql_ea_version = gvEAVersion : gvsql_et_version = gvETVersion : gvsql_eo_version = gvEOVersion
        gvsql_ex_dl_aktiv = aktiv
        ' gvHeute is fixed to Today so the contract date and the comparison use the same day.
        gvHeute = Today
        gvsql_ex_sws = Today.AddDays(tage)
        Assert.True(Praxis.UI(Function()
                                  k.lbl_fehler_check.Text = ""
                                  Return k.Versionen_anzeigen()
                              End Function))

        Assert.Equal(link, Praxis.UI(Function() k.DGV_Installed.Item("Check", 0).Value))
        Assert.Equal(fehler, Praxis.UI(Function() k.lbl_fehler_check.Text))
    End Sub

    ''' <summary>
    ''' A contract ending today still counts: -1 gives False, 0 and 1 give True.
    ''' </summary>
    <Theory>
    <InlineData(-1, False)>
    <InlineData(0, True)>
    <InlineData(1, True)>
    Public Sub WartungsvertragGiltBisEinschließlichHeute(tage As Integer, gültig As Boolean)
        gvHeute = Today
        gvsql_dv_sws = Today.AddDays(tage)
        Assert.Equal(gültig, SWS_Compare("DV"))
    End Sub

    <Theory>
    <InlineData("6.3.0", "6.2.0", True)>
    <InlineData("6.10", "6.9", True)>
    <InlineData("7.0", "6.9.9", True)>
    <InlineData("6.2.0.5", "6.2.0.4", True)>
    <InlineData("6.2.0", "6.2.0", False)>
    <InlineData("6.1.9", "6.2.0", False)>
    <InlineData("6.2", "6.2.5", False)>
    <InlineData("6.2.0", "6.2.0.1", False)>
    Public Sub CompareVersionVergleichtDieTeileAlsZahlen(verfügbar As String, installiert As String, neuer As Boolean)
        Assert.Equal(neuer, Compare_Version(verfügbar, installiert, "EX"))
    End Sub

    <Fact>
    Public Sub CheckInternetFileMeldetEinenUngültigenLinkAlsFehlend()
        Dim k = Praxis.Laufend()
        ' Eingabe answers the input prompt with text that is not a link, and the two OK answers
        ' close the dialogs. Eingabe is reset so later tests see no preset input.
        Praxis.Eingabe = "kein Link"
        Praxis.Antworten(DialogResult.OK, DialogResult.OK)
        Praxis.UI(Sub() k.CheckInternetFileToolStripMenuItem.PerformClick())
        Praxis.Eingabe = Nothing

        Assert.Equal("Die Datei ist nicht vorhanden!", Praxis.Meldungen.Last())
    End Sub

    <Fact>
    Public Sub SplittenLegtJedenLinkAlsZeileAnUndSortiertDiePdfsNachVariante()
        ' Splitten appends to gvDT_Downloads without clearing it, so the table is cleared here
        ' first.
        gvDL_Verz = "X:\U"
        gvDT_Downloads.Clear()
        ' Every field starts as "0000-00-00", so each date column becomes Nothing and no CDate
        ' call can fail. Fields 10, 13 and 16 hold empty links whose rows are filtered out by
        ' "Link <> ''". Column 19 is passed as -1, so no DLMGR row appears.
        Dim felder = Enumerable.Repeat("0000-00-00", 28).ToArray()
        felder(2) = "dex"
        ' Traced through Splitten with variant "dex": Ex.exe is no PDF and goes to Express;
        ' Rundschreiben_OE goes to Rundschreiben-KFO and Rundschreiben_DE to Rundschreiben-ZA.
        ' Anschreiben_DE matches the "dex" branch, while Anschreiben_OE needs "oex" or "mex" and
        ' is dropped.
        felder(4) = "https://d/Ex.exe;https://d/Rundschreiben_OE.pdf;https://d/Rundschreiben_DE.pdf;https://d/Anschreiben_DE.pdf;https://d/Anschreiben_OE.pdf"
        felder(7) = "https://d/Dv1.exe;https://d/Dv2.exe"
        felder(10) = "" : felder(13) = "" : felder(16) = ""
        Splitten(String.Join("???", felder) & "?S?", 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, -1, 20, 21, 22, 23, 24, 25, 26, 27)

        Assert.Equal({"Express|X:\U\Express\Ex.exe", "Express|X:\U\Express\Rundschreiben-KFO\Rundschreiben_OE.pdf", "Express|X:\U\Express\Rundschreiben-ZA\Rundschreiben_DE.pdf",
                      "Express|X:\U\Express\Anschreiben_DE.pdf", "Dentvis|X:\U\Dentvis\Dv1.exe", "Dentvis|X:\U\Dentvis\Dv2.exe"},
                     gvDT_Downloads.Select("Link <> ''").Select(Function(r) CStr(r("Programm") & "|" & r("File"))))
    End Sub

    <Fact>
    Public Sub HinweiseHörenBeimSchließenWährendDesEinblendensAufEinzublenden()
        ' Reads the non-public Timer_einblenden property through reflection and reports whether
        ' that fade-in timer is still enabled.
        Dim einblenden = Function(h As Form) DirectCast(h.GetType().GetProperty("Timer_einblenden", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(h), System.Windows.Forms.Timer).Enabled
        ' Each of the four hint forms is shown, closed with its cmd_Close button and then
        ' disposed. The names of forms whose fade-in timer keeps running are collected, and the
        ' list must be empty.
        Dim weiter = Praxis.UI(Function() New Form() {New Global.GarnoLin.Update, New Kein_Update, New Verbindungsfehler, New KeineProgramme}.Where(
                                   Function(h)
                                       h.Show()
                                       DirectCast(h.Controls("cmd_Close"), Button).PerformClick()
                                       Dim läuft = einblenden(h)
                                       h.Dispose()
                                       Return läuft
                                   End Function).Select(Function(h) h.Name).ToList())

        Assert.Empty(weiter)
    End Sub

    <Fact>
    Public Sub PraxisIdentWirdInDenDatenbankenAngelegtUndGeändert()
        Dim k = Praxis.Laufend()
        ' The preset "fehlt" stays for any database in which Praxisident_lesen leaves id
        ' unchanged.
        Dim ids = Function() Praxis.UI(Function() {gvExpressDB, gvDVDB, gvEADB}.Select(Function(db)
                                                                                             Dim id As String = "fehlt"
                                                                                             k.Praxisident_lesen(db, id)
                                                                                             Return id
                                                                                         End Function).ToList())
        Praxis.UI(Sub()
                      gvSchema_Ex_existiert = True : gvSchema_DV_existiert = True : gvSchema_EA_existiert = True
                      Delete_cf_praxisident()
                  End Sub)
        Assert.Equal({"fehlt", "fehlt", "fehlt"}, ids())

        ' Create_cf_praxisident is run with the schema flags False and Update_cf_praxisident with
        ' them True; after each call all three databases must hold the new ID.
        gvSchema_Ex_existiert = False : gvSchema_DV_existiert = False : gvSchema_EA_existiert = False
        gvPraxis_ID = "100002"
        Assert.True(Praxis.UI(Function() Create_cf_praxisident()))
        Assert.Equal({"100002", "100002", "100002"}, ids())

        gvSchema_Ex_existiert = True : gvSchema_DV_existiert = True : gvSchema_EA_existiert = True
        gvPraxis_ID = "100003"
        Praxis.UI(Sub() Update_cf_praxisident())
        Assert.Equal({"100003", "100003", "100003"}, ids())
    End Sub
End Class
