' Handles shutdown of the Konfig form. It hides the window's close button and refuses to close
' while gvCloseAllowed is False. Otherwise it closes Startfenster, writes settings to
' GarnoLin.ini, prunes downloads and logs, deletes three DLLs from the startup folder and appends
' a final log entry. Because settings are saved before the cleanup, an exception from a later
' deletion still leaves them written. File locations come from shared globals and the PUBLIC
' environment folder.
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Directory
Imports System.Management.Instrumentation
Imports QuaroZo.Commons
Imports Microsoft.Win32

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    Public WithEvents DGV_Installed As System.Windows.Forms.DataGridView

    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            ' The flag is ORed into the base class style, so every other style bit is kept; it
            ' takes effect when the window handle is created.
            Dim myCp As CreateParams = MyBase.CreateParams
            myCp.ClassStyle = myCp.ClassStyle Or CP_NOCLOSE_BUTTON
            Return myCp
        End Get
    End Property

    Private Sub Konfig_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Setting e.Cancel keeps the form open, and the early Return skips saving and cleanup, so
        ' nothing is changed while processes are still running.
        If gvCloseAllowed = False Then
            MsgBox("Es laufen noch Prozesse, das Beenden ist zur Zeit nicht möglich")
            e.Cancel = True
            Return
        End If

        Startfenster.Close()
        Einstellungen_speichern()

        DownloadDateien_loeschen(30)
        LOGs_loeschen(30)
        ' The three DLLs are removed from the program folder on every close that gets past the
        ' gvCloseAllowed check.
        If IO.File.Exists(String.Concat(Application.StartupPath, "\Mono.Security.dll")) Then
            IO.File.Delete(String.Concat(Application.StartupPath, "\Mono.Security.dll"))
        End If
        If IO.File.Exists(String.Concat(Application.StartupPath, "\Npgsql.dll")) Then
            IO.File.Delete(String.Concat(Application.StartupPath, "\Npgsql.dll"))
        End If
        If IO.File.Exists(String.Concat(Application.StartupPath, "\Npgsql221.dll")) Then
            IO.File.Delete(String.Concat(Application.StartupPath, "\Npgsql221.dll"))
        End If

        ' The log is opened in append mode and closed right away, as everywhere in this file, so
        ' each entry is flushed and no handle stays open.
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   Konfig_FormClosing: Programm beendet")
        gvfs.WriteLine("-------------------------------------------------------------------------------")
        gvfs.Close()
    End Sub

    ''' <summary>
    ''' Schreibt die Einstellungen in GarnoLin.ini, die Konfig_Load und Check_Postgres lesen;
    ''' beim Schließen und über cmd_save_settings.
    ''' </summary>
    Private Sub Einstellungen_speichern()
        ' The folder is created first; the Exists check below then keeps the server write from
        ' running if creation failed.
        Ordner_erstellen(Environ("PUBLIC") & "\QuaroZo\CfDownloadManager")
        ' Server and port are written only when the field holds a real entry, not the placeholder
        ' prompt or empty text, so neither of those ever overwrites a stored server.
        If Directory.Exists(String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager")) = True AndAlso (Postgreserver.Text <> "Bitte den Postgre-Server angeben" And Postgreserver.Text <> "") Then
            Try
                INI_Write("GLOBAL", "Postgreserver", Postgreserver.Text, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "PostgresPort", gvPostgresPort, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & String.Concat("   Einstellungen_speichern: Datei '", Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini' konnte nicht beschrieben werden."))
                gvfs.Close()
            End Try
        End If
        ' The label holds exactly this prefix when no practice is set; then only Praxisname is
        ' stored, as "Unbekannt", and the other keys keep their earlier values.
        If Label_Praxis.Text = "für Praxis: " Then
            Try
                INI_Write("GLOBAL", "Praxisname", "Unbekannt", String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & String.Concat("   Einstellungen_speichern: Datei '", Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini' konnte nicht beschrieben werden."))
                gvfs.Close()
            End Try
        Else
            Try
                INI_Write("GLOBAL", "Praxisname", gvPraxis, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "Praxisort", gvOrt, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "Automatisch", Chk_timer.CheckState, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "Dauer", txt_std_check.Text, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "StartLogon", chk_start_logon.CheckState, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
                INI_Write("GLOBAL", "Support", gvSupport, String.Concat(Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini"))
            Catch ex As Exception
                gvfs = File.AppendText(gvLogDateiname)
                gvfs.WriteLine(Now & String.Concat("   Einstellungen_speichern: Datei '", Environ("PUBLIC"), "\QuaroZo\CfDownloadManager\GarnoLin.ini' konnte nicht beschrieben werden."))
                gvfs.Close()
            End Try
        End If
    End Sub
End Class
