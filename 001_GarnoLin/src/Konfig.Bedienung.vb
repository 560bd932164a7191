' Event handlers for the Konfig form. Two expand/collapse button pairs show or hide Panel1 and
' Panel_settings and restack the panels. The logon checkbox creates or deletes a scheduled task
' and logs the change through the shared writer gvfs. Saving settings shows a confirmation label
' that a timer hides again. Menu items open the log, changelog, About dialog and the bundled
' SumatraPDF viewer. DGV_Installed gets tooltips for rows whose update flag is set.
Option Explicit On
Imports System
Imports System.IO
Imports System.Diagnostics

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the details panel and swaps which of the two buttons is visible.
    ''' </summary>
    Public Sub btn_expand_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_expand1.Click
        Panel1.Visible = True
        btn_expand1.Visible = False
        btn_collapse1.Visible = True

        Panel_other_downloads.BackColor = Color.Gray
        ' Each BringToFront puts that panel above all its siblings, so the last call ends on top.
        ' The resulting stack from top down is Panel_other_downloads, Panel1, Panel3,
        ' Panel_settings, Panel_bottom.
        Panel_bottom.BringToFront()
        Panel_settings.BringToFront()
        Panel3.BringToFront()
        Panel1.BringToFront()
        Panel_other_downloads.BringToFront()
    End Sub

    ''' <summary>
    ''' Only undoes visibility and colour. The stacking from the expand handler is left as it is,
    ''' because a hidden panel does not cover anything.
    ''' </summary>
    Private Sub btn_collapse_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_collapse1.Click
        Panel1.Visible = False
        btn_expand1.Visible = True
        btn_collapse1.Visible = False

        Panel_other_downloads.BackColor = Color.Gainsboro
    End Sub

    ''' <summary>
    ''' Zeigt die Einstellungen, wie btn_expand_Click1 die Details zeigt.
    ''' </summary>
    Public Sub btn_expand_Click2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_expand2.Click
        Panel_settings.Visible = True
        btn_expand2.Visible = False
        btn_collapse2.Visible = True

        Panel3.BackColor = Color.Gray
        ' Uses the same stacking sequence as btn_expand_Click1, so the layering comes out the same
        ' whichever section was opened last.
        Panel_bottom.BringToFront()
        Panel_settings.BringToFront()
        Panel3.BringToFront()
        Panel1.BringToFront()
        Panel_other_downloads.BringToFront()
    End Sub

    ''' <summary>
    ''' Mirrors btn_collapse_Click1, restoring the Gainsboro header colour of Panel3.
    ''' </summary>
    Public Sub btn_collapse_Click2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_collapse2.Click
        Panel_settings.Visible = False
        btn_expand2.Visible = True
        btn_collapse2.Visible = False

        Panel3.BackColor = Color.Gainsboro
    End Sub

    Private Sub chk_start_logon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_start_logon.CheckedChanged
        ' Der Autostart läuft über die Aufgabenplanung.
        If chk_start_logon.Checked = True Then
            ' CheckedChanged fires whenever Checked changes, including when code sets it. So the
            ' task is created or deleted in those cases too, not only on a user click.
            Create_Task()
        Else
            Delete_Task()
        End If
        ' The log line records the new state after the task action. The writer is opened in append
        ' mode and closed right away, so the log file is not held open between entries.
        gvfs = File.AppendText(gvLogDateiname)
        gvfs.WriteLine(Now & "   chk_start_logon: Start bei Anmeldung = " & chk_start_logon.Checked)
        gvfs.Close()
    End Sub

    ''' <summary>
    ''' Settings are written before the message appears, so the label only shows once
    ''' Einstellungen_speichern has returned without throwing.
    ''' </summary>
    Private Sub cmd_save_settings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_save_settings.Click
        Einstellungen_speichern()
        Lbl_save_messge.Text = "Einstellungen wurden gespeichert"
        Lbl_save_messge.Visible = True
        ' Starts a one-shot display: the first Tick switches the timer off and hides the label
        ' again.
        Timer_show_save_success.Enabled = True
    End Sub

    Private Sub Timer_show_save_success_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_show_save_success.Tick
        Timer_show_save_success.Enabled = False
        Lbl_save_messge.Visible = False
    End Sub

    ''' <summary>
    ''' Zählt jede Sekunde die Sekunden bis zur nächsten automatischen Prüfung herunter.
    ''' </summary>
    Private Sub Timer_next_check_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_next_check.Tick
        ' The value stops at zero and is not reset here, so the label keeps showing 00:00:00 until
        ' the value is changed elsewhere.
        If gvNextCheckIn > 0 Then gvNextCheckIn -= 1
        ' For example, 3725 seconds shows as 01:02:05. The hh specifier shows only the hours part
        ' of the day, so from 86400 seconds upward the days are not displayed.
        lbl_next_check.Text = "Nächster autom. Check in: " & TimeSpan.FromSeconds(gvNextCheckIn).ToString("hh\:mm\:ss")
    End Sub

    Private Sub JetztPrüfenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JetztPrüfenToolStripMenuItem.Click
        ' Runs the same code as the check button, passing the menu item as sender.
        cmd_check_Click_1(sender, e)
    End Sub

    Private Sub BeendenToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BeendenToolStripMenuItem2.Click
        Me.Close()
    End Sub

    Private Sub LOGDateiAnzeigenToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LOGDateiAnzeigenToolStripMenuItem1.Click
        ' Opening a data file path with Process.Start launches it with whichever program Windows
        ' associates with that file type.
        Process.Start(gvLogDateiname)

    End Sub

    Private Sub HilfeAnzeigenPDFDateiToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HilfeAnzeigenPDFDateiToolStripMenuItem.Click

        ' CreateDirectory does nothing if the folder already exists. Errors are swallowed so the
        ' viewer can still start without its settings folder.
        Try
            Dim path2 As String = Environ("APPDATA") & "\SumatraPDF"
            System.IO.Directory.CreateDirectory(path2)
        Catch ex As Exception

        End Try

        Try
            ' The settings file is overwritten from the embedded resource on every call, so any
            ' changes made to it in the viewer are replaced.
            System.IO.File.WriteAllText(Environ("APPDATA") & "\SumatraPDF\SumatraPDF-settings.txt", My.Resources.SumatraPDF_settings)
        Catch ex As Exception

        End Try

        Dim Pdffileopen As New ProcessStartInfo
        ' FileName gilt samt Leerzeichen als ein Dateiname und braucht keine Anführungszeichen.
        Pdffileopen.FileName = Application.StartupPath & "\" & "SumatraPDF.exe"
        ' Unlike FileName, the argument string is split at spaces, so the PDF path is wrapped in
        ' double quotes (Chr(34)).
        Pdffileopen.Arguments = Chr(34) & Application.StartupPath & "\" & "Hilfe.pdf" & Chr(34)
        Process.Start(Pdffileopen)

    End Sub

    Private Sub VersionshistorieToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VersionshistorieToolStripMenuItem1.Click
        ' Opens the changelog next to the executable through its file association.
        Process.Start(Application.StartupPath & "\Changelog.txt")
    End Sub

    Private Sub InfoÜberDasProgrammToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InfoÜberDasProgrammToolStripMenuItem1.Click
        ' ShowDialog blocks this form until the About dialog is closed.
        Dim InfoFormIns As New About
        InfoFormIns.ShowDialog()
    End Sub

    Private Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub PDFViewerÖffnenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PDFViewerÖffnenToolStripMenuItem.Click


        ' Prepares the viewer folder and settings exactly as the help menu does, but starts
        ' SumatraPDF without a file argument.
        Try
            Dim path2 As String = Environ("APPDATA") & "\SumatraPDF"
            System.IO.Directory.CreateDirectory(path2)
        Catch ex As Exception

        End Try

        Try
            System.IO.File.WriteAllText(Environ("APPDATA") & "\SumatraPDF\SumatraPDF-settings.txt", My.Resources.SumatraPDF_settings)
        Catch ex As Exception

        End Try

        Dim Pdffileopen As New ProcessStartInfo
        Pdffileopen.FileName = Application.StartupPath & "\" & "SumatraPDF.exe"
        Process.Start(Pdffileopen)

    End Sub

    ''' <summary>
    ''' Runs for every cell as it is painted. Only the Info column is handled. A tooltip is set or
    ''' cleared only when that program's update flag is True; otherwise the existing tooltip stays.
    ''' </summary>
    Private Sub DGV_Installed_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DGV_Installed.CellFormatting
        'testen, ob die Zelle zur Spalte "Info" gehört
        If e.ColumnIndex = DGV_Installed.Columns("Info").Index Then

            ' VB's And evaluates both sides even when the first is False. So AnschreibenAvailable
            ' is called each time an Info cell of any row is formatted. The program names are
            ' compared with their leading space.
            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " dental/ortho Express" And gvEXUpdateAvailable = True And AnschreibenAvailable("Express") Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = "Mehr Informationen zum Express Update (Anschreiben wird heruntergeladen)"
            ElseIf DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " dental/ortho Express" And gvEXUpdateAvailable = True And AnschreibenAvailable("Express") = False Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = ""
            End If

            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " dental Vision" And gvDVUpdateAvailable = True And AnschreibenAvailable("Dentvis") Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = "Mehr Informationen zum dental Vision Update (Anschreiben wird heruntergeladen)"
            ElseIf DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " dental Vision" And gvDVUpdateAvailable = True And AnschreibenAvailable("Dentvis") = False Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = ""
            End If

            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " express Timer" And gvETUpdateAvailable = True And AnschreibenAvailable("Timer") Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = "Mehr Informationen zum express Timer Update (Anschreiben wird heruntergeladen)"
            ElseIf DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " express Timer" And gvETUpdateAvailable = True And AnschreibenAvailable("Timer") = False Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = ""
            End If

            If DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " express Organizer" And gvEOUpdateAvailable = True And AnschreibenAvailable("Organizer") Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = "Mehr Informationen zum express Organizer Update (Anschreiben wird heruntergeladen)"
                ' Return leaves the handler. With no code after the blocks, the effect is the same
                ' as falling through.
                Return
            ElseIf DGV_Installed(DGV_Installed.Columns("Programmname").Index, e.RowIndex).Value = " express Organizer" And gvEOUpdateAvailable = True And AnschreibenAvailable("Organizer") = False Then
                DGV_Installed(DGV_Installed.Columns("Info").Index, e.RowIndex).ToolTipText = ""
            End If

        End If
    End Sub

End Class
