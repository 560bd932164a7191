' Declares the controls, timers and background workers of the settings window and the shared state
' for file downloads, and it shuts the window down cleanly. Four BackgroundWorker instances run
' work off the UI thread. They share one set of stream, request and byte-counter fields, except
' for the separate stream pair kept for the second worker's downloads. Dispose hides the tray icon
' before it releases the designer's component container and the base form.
Imports System.Threading
Imports Npgsql
Imports QuaroZo.Commons
Imports System.IO
Imports Microsoft.Win32.TaskScheduler

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The tray icon is not part of components, so Dispose hides it explicitly.
    ''' </summary>
    Friend WithEvents icon_app_tray As NotifyIcon
    Friend WithEvents ContextMenu_icon_tray As ContextMenuStrip
    Friend WithEvents WiederherstellenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' These are WinForms timers, so their Tick events run on the UI thread and may touch controls
    ''' directly.
    ''' </summary>
    Friend WithEvents Timer_auto_check As System.Windows.Forms.Timer
    Friend WithEvents Timer_show_save_success As System.Windows.Forms.Timer
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents DateiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ExtrasToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HilfeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InfoÜberDasProgrammToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionshistorieToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents HilfeAnzeigenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents JetztPrüfenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer_next_check As System.Windows.Forms.Timer
    Friend WithEvents LOGDateiAnzeigenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents lbl_installierte_Programme As Label
    Friend WithEvents Label_last_Check As Label
    Friend WithEvents Lbl_save_messge As Label
    Friend WithEvents cmd_save_settings As Button
    Friend WithEvents chk_start_logon As CheckBox
    Friend WithEvents txt_std_check As TextBox
    Friend WithEvents Chk_timer As CheckBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Postgreserver As TextBox
    Friend WithEvents cmd_exit As Button
    Friend WithEvents Panel3 As Panel
    Friend WithEvents lbl_settings As Label
    Friend WithEvents btn_collapse2 As Button
    Friend WithEvents Panel_Main As Panel
    Friend WithEvents Panel_settings As Panel
    Friend WithEvents Panel_Header As Panel
    Friend WithEvents Panel_left_Header As Panel
    Friend WithEvents Label_Praxis As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lblProgress As Label
    Friend WithEvents Panel_CF_Logo As Panel
    Friend WithEvents PictureBox6 As PictureBox
    Friend WithEvents Panel_bottom As Panel
    Friend WithEvents Panel_cmd_exit As Panel
    Friend WithEvents Panel_Up_Down2 As Panel
    Friend WithEvents btn_expand2 As Button
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ExtrasToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents LOGDateiAnzeigenToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents HilfeToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents HilfeAnzeigenPDFDateiToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents VersionshistorieToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents InfoÜberDasProgrammToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripProgressBar As ToolStripProgressBar
    Friend WithEvents ToolStrip_lbl_Download_File As ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStrip_lbl_download As ToolStripLabel
    Friend WithEvents ToolStrip_btn_cancel As ToolStripButton
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents lbl_next_check As Label
    Friend WithEvents lbl_fehler_check As Label
    Friend WithEvents Panel_other_downloads As Panel
    Friend WithEvents Panel_Up_Down1 As Panel
    Friend WithEvents btn_expand1 As Button
    Friend WithEvents btn_collapse1 As Button
    Friend WithEvents lbl_other_downloads As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents PDFViewerÖffnenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LinksDerUpdatesAnzeigenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CheckInternetFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents DownloadInternetFileToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents LinkLabel_Webseite As LinkLabel
    ''' <summary>
    ''' The link columns render their cells as clickable links, and Download renders a checkbox per
    ''' row.
    ''' </summary>
    Friend WithEvents Programm As DataGridViewImageColumn
    Friend WithEvents Programmname As DataGridViewTextBoxColumn
    Friend WithEvents inst_version As DataGridViewTextBoxColumn
    Friend WithEvents available_version As DataGridViewTextBoxColumn
    Friend WithEvents Info As DataGridViewImageColumn
    Friend WithEvents Download As DataGridViewCheckBoxColumn
    Friend WithEvents Check As DataGridViewLinkColumn
    Friend WithEvents install As DataGridViewLinkColumn
    Friend WithEvents open_folder As DataGridViewLinkColumn

    ''' <summary>
    ''' DoWork runs on a thread-pool thread and must not touch controls. ProgressChanged and
    ''' RunWorkerCompleted are raised on the UI thread when the worker was started from it. Each
    ''' worker is a separate instance, so each can run independently of the others.
    ''' </summary>
    Dim WithEvents worker As New System.ComponentModel.BackgroundWorker()
    Dim WithEvents worker_cfsetups As New System.ComponentModel.BackgroundWorker()
    Dim WithEvents worker_wait As New System.ComponentModel.BackgroundWorker()
    Dim WithEvents TestDownloadWorker As New System.ComponentModel.BackgroundWorker()

    ''' <summary>
    ''' The field initializer runs when the form is constructed, before InitializeComponent in the
    ''' constructor body.
    ''' </summary>
    Dim lWait As Waiting = New Waiting
    Private Const CP_NOCLOSE_BUTTON As Integer = &H200
    ''' <summary>
    ''' The stopwatch stays Nothing until some method assigns it.
    ''' </summary>
    Dim timer As Stopwatch
    ''' <summary>
    ''' The download state lives in form-level fields shared by every method of the form. Because of
    ''' VB array bounds, New Byte(32768) creates 32769 bytes. The _cfsetups stream pair is kept
    ''' apart from bis and fos, so two downloads can hold open streams at the same time. There is
    ''' only one request and response field, though.
    ''' </summary>
    Dim loaded As Long,
        speed As Double,
        url As String,
        des As String,
        buffer As Byte() = New Byte(32768) {},
        totBytes As Long = 0,
        curBytes As Long = 0,
        readBytes As Long,
        bis As Stream,
        fos As FileStream,
        bis_cfsetups As Stream,
        fos_cfsetups As FileStream,
        request As System.Net.HttpWebRequest,
        response As System.Net.HttpWebResponse

    ''' <summary>
    ''' These tooltips are separate instances and are not added to components, so components.Dispose
    ''' does not release them.
    ''' </summary>
    Dim Tooltip_EX As New ToolTip
    Dim Tooltip_DV As New ToolTip
    Dim Tooltip_ET As New ToolTip

    ''' <summary>
    ''' InitializeComponent creates and lays out the controls declared above. It must run before any
    ''' code uses them, or they are still Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form release its handle even if hiding the icon or
        ' disposing components throws.
        Try
            ' Monos NotifyIcon gehört nicht zu components. Bleibt es im Infobereich, wartet sein
            ' Finalizer beim Beenden auf eine Nachricht, die nie kommt, und das Programm endet nicht.
            If disposing Then icon_app_tray.Visible = False
            ' The managed components are only touched when disposing is True, because during
            ' finalization they may already have been collected. The check also covers a form
            ' whose designer never created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base Dispose is always called with the same flag, so the window handle and child
            ' controls are released.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
