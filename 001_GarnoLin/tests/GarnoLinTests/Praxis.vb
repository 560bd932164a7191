Imports System.Reflection
Imports System.Threading

''' <summary>
''' Die Beispielpraxis aus sample/ in einem eigenen Ordner, die Windows-Umgebungsvariablen, die das
''' Programm liest, und ein UI-Thread mit Nachrichtenschleife, auf dem Konfig wie im Programm läuft.
''' </summary>
Public NotInheritable Class Praxis
    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "GarnoLinTests")
    Public Shared ReadOnly Sample As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "sample"))
    ''' <summary>Texte der Meldungsfenster, die Antworten() beantwortet hat.</summary>
    Public Shared ReadOnly Meldungen As New List(Of String)
    ''' <summary>Der Text, den Antworten() in die Eingabefelder eines Fensters schreibt.</summary>
    Public Shared Eingabe As String
    Private Shared fenster As Control
    Private Shared offen As New Queue(Of DialogResult)
    Private Shared wächter As System.Threading.Timer

    ''' <summary>Legt die Beispielpraxis neu an und richtet die Umgebung darauf.</summary>
    Public Shared Sub Installieren()
        SyncLock offen
            offen.Clear()
        End SyncLock
        If Directory.Exists(Root) Then Directory.Delete(Root, True)
        For Each name In {"PUBLIC", "APPDATA", "TEMP", "windir"}
            Directory.CreateDirectory(Path.Combine(Root, name.ToLower()))
            Environment.SetEnvironmentVariable(name, Path.Combine(Root, name.ToLower()))
        Next
        Directory.CreateDirectory(Path.Combine(Root, "windir", "system32"))
        ' Unter dem Testhost ist Application.StartupPath dessen Ordner: dort startet das Programm den Betrachter.
        Dim betrachter = Path.Combine(Application.StartupPath, "SumatraPDF.exe")
        If Not File.Exists(betrachter) Then File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SumatraPDF.exe"), betrachter)
        ' Unter Windows derselbe Name wie TEMP; Splitten liest ihn so.
        Environment.SetEnvironmentVariable("Temp", Path.Combine(Root, "temp"))
        Environment.SetEnvironmentVariable("ComSpec", "cmd.exe")
        Environment.SetEnvironmentVariable("COMPUTERNAME", Environment.MachineName)
        Environment.SetEnvironmentVariable("TASKSCHEDULER_FILE", Path.Combine(Root, "tasks.txt"))
        Dim p = Process.Start(New ProcessStartInfo("bash", """" & Sample & "/install.sh"" """ & Root & """") With {.UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>
    ''' Startet Konfig wie das Programm nach dem Startfenster: die Standardinstanz, angezeigt. Mit
    ''' Argumenten (wie hier die des Testhosts) geht das Fenster in den Infobereich; auf Wunsch holt es
    ''' "Wiederherstellen" im Menü des Symbols zurück.
    ''' </summary>
    Public Shared Function Starten(Optional wiederherstellen As Boolean = True) As Konfig
        Dim k = UI(Function()
                       ' Die Hinweise in Module1 leben wie im Programm länger als ein Fenster: sie gehen nicht mit ihm.
                       Dim alt = Global.GarnoLin.My.MyProject.Forms.m_Konfig
                       If alt IsNot Nothing Then
                           For Each f In alt.OwnedForms
                               alt.RemoveOwnedForm(f)
                           Next
                       End If
                       Global.GarnoLin.My.MyProject.Forms.Konfig = Nothing
                       Global.GarnoLin.My.MyProject.Forms.Konfig.Show()
                       Return Global.GarnoLin.My.MyProject.Forms.Konfig
                   End Function)
        If UI(Function() k.Postgreserver.Text <> "Bitte den Postgre-Server angeben") Then
            Assert.True(Warten(Function() Not k.Visible, 10))
            If wiederherstellen Then
                ' Wie ein Benutzer erst, wenn der Fenstermanager das Minimieren abgeschlossen hat, und danach, bis er
                ' das Fenster wiederhergestellt hat.
                Thread.Sleep(2000)
                UI(Sub() k.WiederherstellenToolStripMenuItem.PerformClick())
                Assert.True(Warten(Function() k.Visible AndAlso k.WindowState = FormWindowState.Normal, 10))
            End If
        End If
        Return k
    End Function

    ''' <summary>Die laufende Konfig, sonst die Beispielpraxis frisch gestartet.</summary>
    Public Shared Function Laufend() As Konfig
        Dim k = UI(Function() Global.GarnoLin.My.MyProject.Forms.m_Konfig)
        If k IsNot Nothing AndAlso Not k.IsDisposed Then Return k
        Installieren()
        Return Starten()
    End Function

    Public Shared Function UI(Of T)(f As Func(Of T)) As T
        Return DirectCast(Steuerung.Invoke(f), T)
    End Function

    Public Shared Sub UI(a As Action)
        Steuerung.Invoke(a)
    End Sub

    ''' <summary>Wartet, bis die Bedingung (auf dem UI-Thread geprüft) gilt.</summary>
    Public Shared Function Warten(bedingung As Func(Of Boolean), Optional sekunden As Integer = 60) As Boolean
        Dim ende = Now.AddSeconds(sekunden)
        Do Until UI(bedingung)
            If Now > ende Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>Beantwortet die nächsten modalen Fenster der Reihe nach und merkt sich ihre Texte (sonst Namen).</summary>
    Public Shared Sub Antworten(ParamArray ergebnisse As DialogResult())
        SyncLock offen
            For Each e In ergebnisse
                offen.Enqueue(e)
            Next
        End SyncLock
        If wächter Is Nothing Then wächter = New System.Threading.Timer(AddressOf Prüfen, Nothing, 200, 200)
    End Sub

    Private Shared Sub Prüfen(state As Object)
        Steuerung.BeginInvoke(Sub()
                                  For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                      If Not f.Modal OrElse Not f.Visible Then Continue For
                                      SyncLock offen
                                          If offen.Count = 0 Then Return
                                          Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                          Meldungen.Add(If(text Is Nothing, f.Name, CStr(text.GetValue(f))))
                                          If Eingabe IsNot Nothing Then f.Controls.OfType(Of TextBox)().ToList().ForEach(Sub(t) t.Text = Eingabe)
                                          f.DialogResult = offen.Dequeue()
                                      End SyncLock
                                  Next
                              End Sub)
    End Sub

    Private Shared ReadOnly Property Steuerung As Control
        Get
            SyncLock Meldungen
                If fenster Is Nothing Then
                    Dim bereit As New ManualResetEvent(False)
                    Dim t As New Thread(Sub()
                                            fenster = New Control()
                                            fenster.CreateControl()
                                            ' Mono stellt Post (etwa das Ende eines BackgroundWorker) sonst über ein Fenster
                                            ' zu, das dem Thread gehört, der das erste Steuerelement baute: oft ein Testthread
                                            ' ohne Nachrichtenschleife (Mono legt Module1 samt Formularen schon beim
                                            ' Übersetzen einer Testmethode an). Hier geht Post an diesen Thread.
                                            WindowsFormsSynchronizationContext.AutoInstall = False
                                            SynchronizationContext.SetSynchronizationContext(New Zustellung())
                                            bereit.Set()
                                            Application.Run()
                                        End Sub)
                    t.IsBackground = True
                    t.SetApartmentState(ApartmentState.STA)
                    t.Start()
                    bereit.WaitOne()
                    ' Das laufende Fenster geht vor dem Entladen der Testdomäne wie beim Beenden: steht sein Symbol
                    ' noch im Infobereich, wartet unter Mono sonst dessen Finalizer endlos.
                    AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() UI(Sub() Global.GarnoLin.My.MyProject.Forms.m_Konfig?.Dispose())
                End If
                Return fenster
            End SyncLock
        End Get
    End Property

    ''' <summary>Stellt Post und Send über das Fenster des UI-Threads zu.</summary>
    Private NotInheritable Class Zustellung
        Inherits SynchronizationContext

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            fenster.BeginInvoke(d, state)
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            fenster.Invoke(d, state)
        End Sub

        Public Overrides Function CreateCopy() As SynchronizationContext
            Return Me
        End Function
    End Class
End Class
