Partial Class Konfig
    Inherits System.Windows.Forms.Form

    'WICHTIG: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Konfig))
        Dim DataGridViewCellStyle52 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle53 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle54 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle55 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle56 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle57 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle58 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle59 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle60 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle61 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.icon_app_tray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu_icon_tray = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.JetztPrüfenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WiederherstellenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer_auto_check = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_show_save_success = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtrasToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LOGDateiAnzeigenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PDFViewerÖffnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LinksDerUpdatesAnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckInternetFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DownloadInternetFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeAnzeigenPDFDateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionshistorieToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoÜberDasProgrammToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtrasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LOGDateiAnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeAnzeigenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VersionshistorieToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoÜberDasProgrammToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer_next_check = New System.Windows.Forms.Timer(Me.components)
        Me.Panel_Main = New System.Windows.Forms.Panel()
        Me.Panel_other_downloads = New System.Windows.Forms.Panel()
        Me.Panel_Up_Down1 = New System.Windows.Forms.Panel()
        Me.btn_expand1 = New System.Windows.Forms.Button()
        Me.btn_collapse1 = New System.Windows.Forms.Button()
        Me.lbl_other_downloads = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LinkLabel_Webseite = New System.Windows.Forms.LinkLabel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel_Up_Down2 = New System.Windows.Forms.Panel()
        Me.btn_expand2 = New System.Windows.Forms.Button()
        Me.btn_collapse2 = New System.Windows.Forms.Button()
        Me.lbl_settings = New System.Windows.Forms.Label()
        Me.Panel_settings = New System.Windows.Forms.Panel()
        Me.cmd_save_settings = New System.Windows.Forms.Button()
        Me.Lbl_save_messge = New System.Windows.Forms.Label()
        Me.chk_start_logon = New System.Windows.Forms.CheckBox()
        Me.txt_std_check = New System.Windows.Forms.TextBox()
        Me.Chk_timer = New System.Windows.Forms.CheckBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Postgreserver = New System.Windows.Forms.TextBox()
        Me.Panel_bottom = New System.Windows.Forms.Panel()
        Me.lbl_next_check = New System.Windows.Forms.Label()
        Me.Label_last_Check = New System.Windows.Forms.Label()
        Me.lbl_fehler_check = New System.Windows.Forms.Label()
        Me.Panel_cmd_exit = New System.Windows.Forms.Panel()
        Me.cmd_exit = New System.Windows.Forms.Button()
        Me.DGV_Installed = New System.Windows.Forms.DataGridView()
        Me.lbl_installierte_Programme = New System.Windows.Forms.Label()
        Me.Panel_Header = New System.Windows.Forms.Panel()
        Me.Panel_left_Header = New System.Windows.Forms.Panel()
        Me.Label_Praxis = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.Panel_CF_Logo = New System.Windows.Forms.Panel()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.ToolStrip_lbl_Download_File = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip_lbl_download = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStrip_btn_cancel = New System.Windows.Forms.ToolStripButton()
        Me.Programm = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Programmname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.inst_version = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.available_version = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Info = New System.Windows.Forms.DataGridViewImageColumn()
        Me.Download = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.Check = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.install = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.open_folder = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.ContextMenu_icon_tray.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.Panel_Main.SuspendLayout()
        Me.Panel_other_downloads.SuspendLayout()
        Me.Panel_Up_Down1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel_Up_Down2.SuspendLayout()
        Me.Panel_settings.SuspendLayout()
        Me.Panel_bottom.SuspendLayout()
        Me.Panel_cmd_exit.SuspendLayout()
        CType(Me.DGV_Installed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Header.SuspendLayout()
        Me.Panel_left_Header.SuspendLayout()
        Me.Panel_CF_Logo.SuspendLayout()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'icon_app_tray
        '
        Me.icon_app_tray.Text = "CF Download Manager"
        Me.icon_app_tray.Visible = True
        '
        'ContextMenu_icon_tray
        '
        Me.ContextMenu_icon_tray.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JetztPrüfenToolStripMenuItem, Me.WiederherstellenToolStripMenuItem, Me.BeendenToolStripMenuItem})
        Me.ContextMenu_icon_tray.Name = "ContextMenu_icon_tray"
        Me.ContextMenu_icon_tray.Size = New System.Drawing.Size(163, 70)
        '
        'JetztPrüfenToolStripMenuItem
        '
        Me.JetztPrüfenToolStripMenuItem.Name = "JetztPrüfenToolStripMenuItem"
        Me.JetztPrüfenToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.JetztPrüfenToolStripMenuItem.Text = "Jetzt prüfen"
        '
        'WiederherstellenToolStripMenuItem
        '
        Me.WiederherstellenToolStripMenuItem.Name = "WiederherstellenToolStripMenuItem"
        Me.WiederherstellenToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.WiederherstellenToolStripMenuItem.Text = "Wiederherstellen"
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'Timer_auto_check
        '
        Me.Timer_auto_check.Interval = 5000
        '
        'Timer_show_save_success
        '
        Me.Timer_show_save_success.Interval = 2000
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ExtrasToolStripMenuItem1, Me.HilfeToolStripMenuItem1})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MenuStrip1.Size = New System.Drawing.Size(924, 24)
        Me.MenuStrip1.TabIndex = 80
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BeendenToolStripMenuItem2})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(44, 20)
        Me.ToolStripMenuItem1.Text = "&Datei"
        '
        'BeendenToolStripMenuItem2
        '
        Me.BeendenToolStripMenuItem2.Image = My.Resources.Resources._Exit
        Me.BeendenToolStripMenuItem2.Name = "BeendenToolStripMenuItem2"
        Me.BeendenToolStripMenuItem2.Size = New System.Drawing.Size(116, 22)
        Me.BeendenToolStripMenuItem2.Text = "&Beenden"
        '
        'ExtrasToolStripMenuItem1
        '
        Me.ExtrasToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LOGDateiAnzeigenToolStripMenuItem1, Me.PDFViewerÖffnenToolStripMenuItem, Me.LinksDerUpdatesAnzeigenToolStripMenuItem, Me.CheckInternetFileToolStripMenuItem, Me.DownloadInternetFileToolStripMenuItem})
        Me.ExtrasToolStripMenuItem1.Name = "ExtrasToolStripMenuItem1"
        Me.ExtrasToolStripMenuItem1.Size = New System.Drawing.Size(50, 20)
        Me.ExtrasToolStripMenuItem1.Text = "E&xtras"
        '
        'LOGDateiAnzeigenToolStripMenuItem1
        '
        Me.LOGDateiAnzeigenToolStripMenuItem1.Name = "LOGDateiAnzeigenToolStripMenuItem1"
        Me.LOGDateiAnzeigenToolStripMenuItem1.Size = New System.Drawing.Size(205, 22)
        Me.LOGDateiAnzeigenToolStripMenuItem1.Text = "&LOG-Datei anzeigen"
        '
        'PDFViewerÖffnenToolStripMenuItem
        '
        Me.PDFViewerÖffnenToolStripMenuItem.Name = "PDFViewerÖffnenToolStripMenuItem"
        Me.PDFViewerÖffnenToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.PDFViewerÖffnenToolStripMenuItem.Text = "&PDF-Viewer öffnen"
        '
        'LinksDerUpdatesAnzeigenToolStripMenuItem
        '
        Me.LinksDerUpdatesAnzeigenToolStripMenuItem.Enabled = False
        Me.LinksDerUpdatesAnzeigenToolStripMenuItem.Name = "LinksDerUpdatesAnzeigenToolStripMenuItem"
        Me.LinksDerUpdatesAnzeigenToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.LinksDerUpdatesAnzeigenToolStripMenuItem.Text = "&Links der Updates anzeigen"
        '
        'CheckInternetFileToolStripMenuItem
        '
        Me.CheckInternetFileToolStripMenuItem.Name = "CheckInternetFileToolStripMenuItem"
        Me.CheckInternetFileToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.CheckInternetFileToolStripMenuItem.Text = "CheckInternetFile"
        Me.CheckInternetFileToolStripMenuItem.Visible = False
        '
        'DownloadInternetFileToolStripMenuItem
        '
        Me.DownloadInternetFileToolStripMenuItem.Name = "DownloadInternetFileToolStripMenuItem"
        Me.DownloadInternetFileToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.DownloadInternetFileToolStripMenuItem.Text = "DownloadInternetFile"
        Me.DownloadInternetFileToolStripMenuItem.Visible = False
        '
        'HilfeToolStripMenuItem1
        '
        Me.HilfeToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HilfeAnzeigenPDFDateiToolStripMenuItem, Me.VersionshistorieToolStripMenuItem1, Me.InfoÜberDasProgrammToolStripMenuItem1})
        Me.HilfeToolStripMenuItem1.Name = "HilfeToolStripMenuItem1"
        Me.HilfeToolStripMenuItem1.Size = New System.Drawing.Size(40, 20)
        Me.HilfeToolStripMenuItem1.Text = "&Hilfe"
        '
        'HilfeAnzeigenPDFDateiToolStripMenuItem
        '
        Me.HilfeAnzeigenPDFDateiToolStripMenuItem.Image = My.Resources.Resources.Questions
        Me.HilfeAnzeigenPDFDateiToolStripMenuItem.Name = "HilfeAnzeigenPDFDateiToolStripMenuItem"
        Me.HilfeAnzeigenPDFDateiToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.HilfeAnzeigenPDFDateiToolStripMenuItem.Text = "&Hilfe anzeigen (PDF-Datei)"
        '
        'VersionshistorieToolStripMenuItem1
        '
        Me.VersionshistorieToolStripMenuItem1.Image = My.Resources.Resources.Help
        Me.VersionshistorieToolStripMenuItem1.Name = "VersionshistorieToolStripMenuItem1"
        Me.VersionshistorieToolStripMenuItem1.Size = New System.Drawing.Size(200, 22)
        Me.VersionshistorieToolStripMenuItem1.Text = "&Versionshistorie"
        '
        'InfoÜberDasProgrammToolStripMenuItem1
        '
        Me.InfoÜberDasProgrammToolStripMenuItem1.Image = My.Resources.Resources.Info
        Me.InfoÜberDasProgrammToolStripMenuItem1.Name = "InfoÜberDasProgrammToolStripMenuItem1"
        Me.InfoÜberDasProgrammToolStripMenuItem1.Size = New System.Drawing.Size(200, 22)
        Me.InfoÜberDasProgrammToolStripMenuItem1.Text = "Inf&o über das Programm"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BeendenToolStripMenuItem1})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.DateiToolStripMenuItem.Text = "&Datei"
        '
        'BeendenToolStripMenuItem1
        '
        Me.BeendenToolStripMenuItem1.Image = My.Resources.Resources._Exit
        Me.BeendenToolStripMenuItem1.Name = "BeendenToolStripMenuItem1"
        Me.BeendenToolStripMenuItem1.Size = New System.Drawing.Size(120, 22)
        Me.BeendenToolStripMenuItem1.Text = "&Beenden"
        '
        'ExtrasToolStripMenuItem
        '
        Me.ExtrasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LOGDateiAnzeigenToolStripMenuItem})
        Me.ExtrasToolStripMenuItem.Name = "ExtrasToolStripMenuItem"
        Me.ExtrasToolStripMenuItem.Size = New System.Drawing.Size(50, 20)
        Me.ExtrasToolStripMenuItem.Text = "E&xtras"
        '
        'LOGDateiAnzeigenToolStripMenuItem
        '
        Me.LOGDateiAnzeigenToolStripMenuItem.Name = "LOGDateiAnzeigenToolStripMenuItem"
        Me.LOGDateiAnzeigenToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.LOGDateiAnzeigenToolStripMenuItem.Text = "LOG-Datei anzeigen"
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HilfeAnzeigenToolStripMenuItem, Me.VersionshistorieToolStripMenuItem, Me.InfoÜberDasProgrammToolStripMenuItem})
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.HilfeToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HilfeToolStripMenuItem.Text = "&Hilfe"
        '
        'HilfeAnzeigenToolStripMenuItem
        '
        Me.HilfeAnzeigenToolStripMenuItem.Image = My.Resources.Resources.Questions
        Me.HilfeAnzeigenToolStripMenuItem.Name = "HilfeAnzeigenToolStripMenuItem"
        Me.HilfeAnzeigenToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.HilfeAnzeigenToolStripMenuItem.Text = "&Hilfe anzeigen (PDF-Datei)"
        '
        'VersionshistorieToolStripMenuItem
        '
        Me.VersionshistorieToolStripMenuItem.Image = My.Resources.Resources.Help
        Me.VersionshistorieToolStripMenuItem.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.VersionshistorieToolStripMenuItem.Name = "VersionshistorieToolStripMenuItem"
        Me.VersionshistorieToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.VersionshistorieToolStripMenuItem.Text = "&Versionshistorie"
        '
        'InfoÜberDasProgrammToolStripMenuItem
        '
        Me.InfoÜberDasProgrammToolStripMenuItem.Image = My.Resources.Resources.Info
        Me.InfoÜberDasProgrammToolStripMenuItem.Name = "InfoÜberDasProgrammToolStripMenuItem"
        Me.InfoÜberDasProgrammToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.InfoÜberDasProgrammToolStripMenuItem.Text = "Inf&o über das Programm"
        '
        'Timer_next_check
        '
        Me.Timer_next_check.Interval = 1000
        '
        'Panel_Main
        '
        Me.Panel_Main.BackColor = System.Drawing.Color.White
        Me.Panel_Main.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Main.Controls.Add(Me.Panel_other_downloads)
        Me.Panel_Main.Controls.Add(Me.Panel1)
        Me.Panel_Main.Controls.Add(Me.Panel3)
        Me.Panel_Main.Controls.Add(Me.Panel_settings)
        Me.Panel_Main.Controls.Add(Me.Panel_bottom)
        Me.Panel_Main.Controls.Add(Me.DGV_Installed)
        Me.Panel_Main.Controls.Add(Me.lbl_installierte_Programme)
        Me.Panel_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Main.Location = New System.Drawing.Point(0, 94)
        Me.Panel_Main.Name = "Panel_Main"
        Me.Panel_Main.Size = New System.Drawing.Size(924, 568)
        Me.Panel_Main.TabIndex = 81
        '
        'Panel_other_downloads
        '
        Me.Panel_other_downloads.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel_other_downloads.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_other_downloads.Controls.Add(Me.Panel_Up_Down1)
        Me.Panel_other_downloads.Controls.Add(Me.lbl_other_downloads)
        Me.Panel_other_downloads.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_other_downloads.Location = New System.Drawing.Point(0, 201)
        Me.Panel_other_downloads.Name = "Panel_other_downloads"
        Me.Panel_other_downloads.Size = New System.Drawing.Size(922, 43)
        Me.Panel_other_downloads.TabIndex = 108
        '
        'Panel_Up_Down1
        '
        Me.Panel_Up_Down1.Controls.Add(Me.btn_expand1)
        Me.Panel_Up_Down1.Controls.Add(Me.btn_collapse1)
        Me.Panel_Up_Down1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel_Up_Down1.Location = New System.Drawing.Point(795, 0)
        Me.Panel_Up_Down1.Name = "Panel_Up_Down1"
        Me.Panel_Up_Down1.Size = New System.Drawing.Size(125, 41)
        Me.Panel_Up_Down1.TabIndex = 107
        '
        'btn_expand1
        '
        Me.btn_expand1.BackColor = System.Drawing.Color.White
        Me.btn_expand1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_expand1.Image = My.Resources.Resources.CollapseArrow
        Me.btn_expand1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_expand1.Location = New System.Drawing.Point(13, 4)
        Me.btn_expand1.Name = "btn_expand1"
        Me.btn_expand1.Size = New System.Drawing.Size(100, 36)
        Me.btn_expand1.TabIndex = 105
        Me.btn_expand1.Text = "Erweitern"
        Me.btn_expand1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_expand1.UseVisualStyleBackColor = False
        '
        'btn_collapse1
        '
        Me.btn_collapse1.BackColor = System.Drawing.Color.White
        Me.btn_collapse1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_collapse1.Image = My.Resources.Resources.ExpandArrow
        Me.btn_collapse1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_collapse1.Location = New System.Drawing.Point(13, 4)
        Me.btn_collapse1.Name = "btn_collapse1"
        Me.btn_collapse1.Size = New System.Drawing.Size(100, 36)
        Me.btn_collapse1.TabIndex = 106
        Me.btn_collapse1.Text = "Reduzieren"
        Me.btn_collapse1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_collapse1.UseVisualStyleBackColor = False
        Me.btn_collapse1.Visible = False
        '
        'lbl_other_downloads
        '
        Me.lbl_other_downloads.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_other_downloads.Image = My.Resources.Resources.Download2
        Me.lbl_other_downloads.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_other_downloads.Location = New System.Drawing.Point(0, 0)
        Me.lbl_other_downloads.Name = "lbl_other_downloads"
        Me.lbl_other_downloads.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lbl_other_downloads.Size = New System.Drawing.Size(581, 40)
        Me.lbl_other_downloads.TabIndex = 91
        Me.lbl_other_downloads.Text = "              nützliche Anleitungen und weitere Downloads..."
        Me.lbl_other_downloads.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.LinkLabel_Webseite)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 244)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(922, 64)
        Me.Panel1.TabIndex = 109
        Me.Panel1.Visible = False
        '
        'LinkLabel_Webseite
        '
        Me.LinkLabel_Webseite.Dock = System.Windows.Forms.DockStyle.Top
        Me.LinkLabel_Webseite.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel_Webseite.Location = New System.Drawing.Point(0, 0)
        Me.LinkLabel_Webseite.Name = "LinkLabel_Webseite"
        Me.LinkLabel_Webseite.Size = New System.Drawing.Size(922, 62)
        Me.LinkLabel_Webseite.TabIndex = 0
        Me.LinkLabel_Webseite.TabStop = True
        Me.LinkLabel_Webseite.Text = "... finden Sie auf unserer Webseite https://www.partner-site.example"
        Me.LinkLabel_Webseite.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Gainsboro
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.Panel_Up_Down2)
        Me.Panel3.Controls.Add(Me.lbl_settings)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 308)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(922, 43)
        Me.Panel3.TabIndex = 104
        '
        'Panel_Up_Down2
        '
        Me.Panel_Up_Down2.Controls.Add(Me.btn_expand2)
        Me.Panel_Up_Down2.Controls.Add(Me.btn_collapse2)
        Me.Panel_Up_Down2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel_Up_Down2.Location = New System.Drawing.Point(795, 0)
        Me.Panel_Up_Down2.Name = "Panel_Up_Down2"
        Me.Panel_Up_Down2.Size = New System.Drawing.Size(125, 41)
        Me.Panel_Up_Down2.TabIndex = 107
        '
        'btn_expand2
        '
        Me.btn_expand2.BackColor = System.Drawing.Color.White
        Me.btn_expand2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_expand2.Image = My.Resources.Resources.CollapseArrow
        Me.btn_expand2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_expand2.Location = New System.Drawing.Point(13, 3)
        Me.btn_expand2.Name = "btn_expand2"
        Me.btn_expand2.Size = New System.Drawing.Size(100, 36)
        Me.btn_expand2.TabIndex = 105
        Me.btn_expand2.Text = "Erweitern"
        Me.btn_expand2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_expand2.UseVisualStyleBackColor = False
        '
        'btn_collapse2
        '
        Me.btn_collapse2.BackColor = System.Drawing.Color.White
        Me.btn_collapse2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_collapse2.Image = My.Resources.Resources.ExpandArrow
        Me.btn_collapse2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_collapse2.Location = New System.Drawing.Point(13, 3)
        Me.btn_collapse2.Name = "btn_collapse2"
        Me.btn_collapse2.Size = New System.Drawing.Size(100, 36)
        Me.btn_collapse2.TabIndex = 106
        Me.btn_collapse2.Text = "Reduzieren"
        Me.btn_collapse2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_collapse2.UseVisualStyleBackColor = False
        Me.btn_collapse2.Visible = False
        '
        'lbl_settings
        '
        Me.lbl_settings.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_settings.Image = My.Resources.Resources.Settings3
        Me.lbl_settings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_settings.Location = New System.Drawing.Point(0, 0)
        Me.lbl_settings.Name = "lbl_settings"
        Me.lbl_settings.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lbl_settings.Size = New System.Drawing.Size(240, 40)
        Me.lbl_settings.TabIndex = 91
        Me.lbl_settings.Text = "              Einstellungen/Sonstiges:"
        Me.lbl_settings.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel_settings
        '
        Me.Panel_settings.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_settings.Controls.Add(Me.cmd_save_settings)
        Me.Panel_settings.Controls.Add(Me.Lbl_save_messge)
        Me.Panel_settings.Controls.Add(Me.chk_start_logon)
        Me.Panel_settings.Controls.Add(Me.txt_std_check)
        Me.Panel_settings.Controls.Add(Me.Chk_timer)
        Me.Panel_settings.Controls.Add(Me.Label2)
        Me.Panel_settings.Controls.Add(Me.Postgreserver)
        Me.Panel_settings.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_settings.Location = New System.Drawing.Point(0, 351)
        Me.Panel_settings.Name = "Panel_settings"
        Me.Panel_settings.Size = New System.Drawing.Size(922, 126)
        Me.Panel_settings.TabIndex = 91
        Me.Panel_settings.Visible = False
        '
        'cmd_save_settings
        '
        Me.cmd_save_settings.Image = My.Resources.Resources.Save2
        Me.cmd_save_settings.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_save_settings.Location = New System.Drawing.Point(356, 39)
        Me.cmd_save_settings.Name = "cmd_save_settings"
        Me.cmd_save_settings.Size = New System.Drawing.Size(109, 44)
        Me.cmd_save_settings.TabIndex = 100
        Me.cmd_save_settings.Text = "           Speichern"
        Me.cmd_save_settings.UseVisualStyleBackColor = True
        '
        'Lbl_save_messge
        '
        Me.Lbl_save_messge.AutoSize = True
        Me.Lbl_save_messge.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lbl_save_messge.Location = New System.Drawing.Point(14, 106)
        Me.Lbl_save_messge.Name = "Lbl_save_messge"
        Me.Lbl_save_messge.Size = New System.Drawing.Size(51, 13)
        Me.Lbl_save_messge.TabIndex = 101
        Me.Lbl_save_messge.Text = "Label10"
        Me.Lbl_save_messge.Visible = False
        '
        'chk_start_logon
        '
        Me.chk_start_logon.AutoSize = True
        Me.chk_start_logon.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_start_logon.Location = New System.Drawing.Point(17, 72)
        Me.chk_start_logon.Name = "chk_start_logon"
        Me.chk_start_logon.Size = New System.Drawing.Size(224, 18)
        Me.chk_start_logon.TabIndex = 99
        Me.chk_start_logon.Text = "automatisch beim Anmelden starten"
        Me.chk_start_logon.UseVisualStyleBackColor = True
        '
        'txt_std_check
        '
        Me.txt_std_check.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_std_check.Location = New System.Drawing.Point(188, 43)
        Me.txt_std_check.Name = "txt_std_check"
        Me.txt_std_check.Size = New System.Drawing.Size(22, 22)
        Me.txt_std_check.TabIndex = 98
        Me.txt_std_check.Text = "3"
        Me.txt_std_check.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Chk_timer
        '
        Me.Chk_timer.AutoSize = True
        Me.Chk_timer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Chk_timer.Location = New System.Drawing.Point(17, 45)
        Me.Chk_timer.Name = "Chk_timer"
        Me.Chk_timer.Size = New System.Drawing.Size(254, 18)
        Me.Chk_timer.TabIndex = 97
        Me.Chk_timer.Text = "automatische Prüfung alle          Stunden"
        Me.Chk_timer.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 15)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 96
        Me.Label2.Text = "Postgre-Server:"
        '
        'Postgreserver
        '
        Me.Postgreserver.Enabled = False
        Me.Postgreserver.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Postgreserver.Location = New System.Drawing.Point(104, 12)
        Me.Postgreserver.Name = "Postgreserver"
        Me.Postgreserver.Size = New System.Drawing.Size(200, 21)
        Me.Postgreserver.TabIndex = 95
        Me.Postgreserver.Text = "Bitte den Postgre-Server angeben"
        '
        'Panel_bottom
        '
        Me.Panel_bottom.Controls.Add(Me.lbl_next_check)
        Me.Panel_bottom.Controls.Add(Me.Label_last_Check)
        Me.Panel_bottom.Controls.Add(Me.lbl_fehler_check)
        Me.Panel_bottom.Controls.Add(Me.Panel_cmd_exit)
        Me.Panel_bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel_bottom.Location = New System.Drawing.Point(0, 477)
        Me.Panel_bottom.Name = "Panel_bottom"
        Me.Panel_bottom.Size = New System.Drawing.Size(922, 89)
        Me.Panel_bottom.TabIndex = 107
        '
        'lbl_next_check
        '
        Me.lbl_next_check.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lbl_next_check.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_next_check.Location = New System.Drawing.Point(0, 23)
        Me.lbl_next_check.Name = "lbl_next_check"
        Me.lbl_next_check.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lbl_next_check.Size = New System.Drawing.Size(698, 22)
        Me.lbl_next_check.TabIndex = 91
        Me.lbl_next_check.Text = "Nächster autom. Check in:"
        Me.lbl_next_check.Visible = False
        '
        'Label_last_Check
        '
        Me.Label_last_Check.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Label_last_Check.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_last_Check.Location = New System.Drawing.Point(0, 45)
        Me.Label_last_Check.Name = "Label_last_Check"
        Me.Label_last_Check.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.Label_last_Check.Size = New System.Drawing.Size(698, 22)
        Me.Label_last_Check.TabIndex = 36
        Me.Label_last_Check.Text = "Letzter Check:"
        '
        'lbl_fehler_check
        '
        Me.lbl_fehler_check.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lbl_fehler_check.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_fehler_check.ForeColor = System.Drawing.Color.Red
        Me.lbl_fehler_check.Location = New System.Drawing.Point(0, 67)
        Me.lbl_fehler_check.Name = "lbl_fehler_check"
        Me.lbl_fehler_check.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lbl_fehler_check.Size = New System.Drawing.Size(698, 22)
        Me.lbl_fehler_check.TabIndex = 90
        Me.lbl_fehler_check.Text = "Fehler:"
        Me.lbl_fehler_check.Visible = False
        '
        'Panel_cmd_exit
        '
        Me.Panel_cmd_exit.Controls.Add(Me.cmd_exit)
        Me.Panel_cmd_exit.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel_cmd_exit.Location = New System.Drawing.Point(698, 0)
        Me.Panel_cmd_exit.Name = "Panel_cmd_exit"
        Me.Panel_cmd_exit.Size = New System.Drawing.Size(224, 89)
        Me.Panel_cmd_exit.TabIndex = 0
        '
        'cmd_exit
        '
        Me.cmd_exit.BackColor = System.Drawing.Color.White
        Me.cmd_exit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.cmd_exit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_exit.Image = My.Resources.Resources.Minimize
        Me.cmd_exit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_exit.Location = New System.Drawing.Point(60, 18)
        Me.cmd_exit.Name = "cmd_exit"
        Me.cmd_exit.Padding = New System.Windows.Forms.Padding(6, 0, 0, 0)
        Me.cmd_exit.Size = New System.Drawing.Size(109, 44)
        Me.cmd_exit.TabIndex = 103
        Me.cmd_exit.Text = "          Minimieren"
        Me.cmd_exit.UseVisualStyleBackColor = False
        '
        'DGV_Installed
        '
        Me.DGV_Installed.AllowUserToAddRows = False
        Me.DGV_Installed.AllowUserToDeleteRows = False
        Me.DGV_Installed.AllowUserToResizeColumns = False
        Me.DGV_Installed.AllowUserToResizeRows = False
        Me.DGV_Installed.BackgroundColor = System.Drawing.Color.White
        Me.DGV_Installed.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DGV_Installed.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None
        Me.DGV_Installed.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Installed.ColumnHeadersVisible = False
        Me.DGV_Installed.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Programm, Me.Programmname, Me.inst_version, Me.available_version, Me.Info, Me.Download, Me.Check, Me.install, Me.open_folder})
        DataGridViewCellStyle52.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle52.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle52.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle52.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle52.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle52.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle52.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Installed.DefaultCellStyle = DataGridViewCellStyle52
        Me.DGV_Installed.Dock = System.Windows.Forms.DockStyle.Top
        Me.DGV_Installed.Location = New System.Drawing.Point(0, 40)
        Me.DGV_Installed.MultiSelect = False
        Me.DGV_Installed.Name = "DGV_Installed"
        Me.DGV_Installed.RowHeadersVisible = False
        Me.DGV_Installed.RowHeadersWidth = 60
        Me.DGV_Installed.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.DGV_Installed.RowTemplate.Height = 80
        Me.DGV_Installed.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Installed.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DGV_Installed.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DGV_Installed.Size = New System.Drawing.Size(922, 40)
        Me.DGV_Installed.TabIndex = 0
        '
        'lbl_installierte_Programme
        '
        Me.lbl_installierte_Programme.BackColor = System.Drawing.Color.Gainsboro
        Me.lbl_installierte_Programme.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_installierte_Programme.Dock = System.Windows.Forms.DockStyle.Top
        Me.lbl_installierte_Programme.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_installierte_Programme.Image = My.Resources.Resources.Checked32
        Me.lbl_installierte_Programme.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_installierte_Programme.Location = New System.Drawing.Point(0, 0)
        Me.lbl_installierte_Programme.Name = "lbl_installierte_Programme"
        Me.lbl_installierte_Programme.Padding = New System.Windows.Forms.Padding(20, 0, 0, 0)
        Me.lbl_installierte_Programme.Size = New System.Drawing.Size(922, 40)
        Me.lbl_installierte_Programme.TabIndex = 1
        Me.lbl_installierte_Programme.Text = "              Installierte/erkannte Programme:"
        Me.lbl_installierte_Programme.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Panel_Header
        '
        Me.Panel_Header.BackgroundImage = My.Resources.Resources.Background
        Me.Panel_Header.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel_Header.Controls.Add(Me.Panel_left_Header)
        Me.Panel_Header.Controls.Add(Me.Panel_CF_Logo)
        Me.Panel_Header.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel_Header.Location = New System.Drawing.Point(0, 24)
        Me.Panel_Header.Name = "Panel_Header"
        Me.Panel_Header.Size = New System.Drawing.Size(924, 70)
        Me.Panel_Header.TabIndex = 84
        '
        'Panel_left_Header
        '
        Me.Panel_left_Header.BackColor = System.Drawing.Color.Transparent
        Me.Panel_left_Header.Controls.Add(Me.Label_Praxis)
        Me.Panel_left_Header.Controls.Add(Me.Label1)
        Me.Panel_left_Header.Controls.Add(Me.lblProgress)
        Me.Panel_left_Header.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel_left_Header.Location = New System.Drawing.Point(0, 0)
        Me.Panel_left_Header.Name = "Panel_left_Header"
        Me.Panel_left_Header.Size = New System.Drawing.Size(481, 70)
        Me.Panel_left_Header.TabIndex = 1
        '
        'Label_Praxis
        '
        Me.Label_Praxis.AutoSize = True
        Me.Label_Praxis.BackColor = System.Drawing.Color.Transparent
        Me.Label_Praxis.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label_Praxis.Location = New System.Drawing.Point(15, 45)
        Me.Label_Praxis.Name = "Label_Praxis"
        Me.Label_Praxis.Size = New System.Drawing.Size(57, 13)
        Me.Label_Praxis.TabIndex = 80
        Me.Label_Praxis.Text = "für Praxis:"
        Me.Label_Praxis.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(14, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(307, 19)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "QuaroZo Download Manager"
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = True
        Me.lblProgress.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.Location = New System.Drawing.Point(91, 45)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(163, 13)
        Me.lblProgress.TabIndex = 81
        Me.lblProgress.Text = "erf. für Aktual. Download Status"
        Me.lblProgress.Visible = False
        '
        'Panel_CF_Logo
        '
        Me.Panel_CF_Logo.BackColor = System.Drawing.Color.Transparent
        Me.Panel_CF_Logo.Controls.Add(Me.PictureBox6)
        Me.Panel_CF_Logo.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel_CF_Logo.Location = New System.Drawing.Point(686, 0)
        Me.Panel_CF_Logo.Name = "Panel_CF_Logo"
        Me.Panel_CF_Logo.Size = New System.Drawing.Size(238, 70)
        Me.Panel_CF_Logo.TabIndex = 0
        '
        'PictureBox6
        '
        Me.PictureBox6.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox6.BackgroundImage = My.Resources.Resources.cf_application
        Me.PictureBox6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.PictureBox6.Location = New System.Drawing.Point(176, 12)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(50, 46)
        Me.PictureBox6.TabIndex = 85
        Me.PictureBox6.TabStop = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripProgressBar, Me.ToolStrip_lbl_Download_File, Me.ToolStripSeparator1, Me.ToolStrip_lbl_download, Me.ToolStripSeparator2, Me.ToolStrip_btn_cancel})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 662)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(924, 25)
        Me.ToolStrip1.TabIndex = 85
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripProgressBar
        '
        Me.ToolStripProgressBar.Name = "ToolStripProgressBar"
        Me.ToolStripProgressBar.Size = New System.Drawing.Size(100, 22)
        Me.ToolStripProgressBar.Visible = False
        '
        'ToolStrip_lbl_Download_File
        '
        Me.ToolStrip_lbl_Download_File.Name = "ToolStrip_lbl_Download_File"
        Me.ToolStrip_lbl_Download_File.Size = New System.Drawing.Size(137, 22)
        Me.ToolStrip_lbl_Download_File.Text = "Heruntergeladen wird: ..."
        Me.ToolStrip_lbl_Download_File.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip_lbl_download
        '
        Me.ToolStrip_lbl_download.Name = "ToolStrip_lbl_download"
        Me.ToolStrip_lbl_download.Size = New System.Drawing.Size(168, 22)
        Me.ToolStrip_lbl_download.Text = "Geschwindigkeit wird ermittelt"
        Me.ToolStrip_lbl_download.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStrip_btn_cancel
        '
        Me.ToolStrip_btn_cancel.Image = My.Resources.Resources.Cancel
        Me.ToolStrip_btn_cancel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStrip_btn_cancel.Name = "ToolStrip_btn_cancel"
        Me.ToolStrip_btn_cancel.Size = New System.Drawing.Size(140, 22)
        Me.ToolStrip_btn_cancel.Text = "Download abbrechen"
        Me.ToolStrip_btn_cancel.Visible = False
        '
        'Programm
        '
        Me.Programm.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle53.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle53.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle53.NullValue = resources.GetObject("DataGridViewCellStyle1.NullValue")
        DataGridViewCellStyle53.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        DataGridViewCellStyle53.SelectionBackColor = System.Drawing.Color.White
        Me.Programm.DefaultCellStyle = DataGridViewCellStyle53
        Me.Programm.HeaderText = "Programm"
        Me.Programm.Name = "Programm"
        Me.Programm.Width = 5
        '
        'Programmname
        '
        Me.Programmname.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle54.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle54.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle54.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle54.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Programmname.DefaultCellStyle = DataGridViewCellStyle54
        Me.Programmname.HeaderText = "Programmname"
        Me.Programmname.MinimumWidth = 100
        Me.Programmname.Name = "Programmname"
        Me.Programmname.ReadOnly = True
        Me.Programmname.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        '
        'inst_version
        '
        Me.inst_version.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle55.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle55.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle55.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle55.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle55.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.inst_version.DefaultCellStyle = DataGridViewCellStyle55
        Me.inst_version.HeaderText = "inst. Version"
        Me.inst_version.MinimumWidth = 150
        Me.inst_version.Name = "inst_version"
        Me.inst_version.ReadOnly = True
        Me.inst_version.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.inst_version.Width = 150
        '
        'available_version
        '
        Me.available_version.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle56.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle56.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle56.SelectionForeColor = System.Drawing.Color.Black
        DataGridViewCellStyle56.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.available_version.DefaultCellStyle = DataGridViewCellStyle56
        Me.available_version.HeaderText = "verf. Version"
        Me.available_version.Name = "available_version"
        Me.available_version.ReadOnly = True
        Me.available_version.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.available_version.Width = 5
        '
        'Info
        '
        Me.Info.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle57.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle57.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle57.NullValue = resources.GetObject("DataGridViewCellStyle5.NullValue")
        DataGridViewCellStyle57.SelectionBackColor = System.Drawing.Color.White
        Me.Info.DefaultCellStyle = DataGridViewCellStyle57
        Me.Info.HeaderText = "Info"
        Me.Info.Name = "Info"
        Me.Info.ReadOnly = True
        Me.Info.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Info.ToolTipText = "Anschreiben vorab herunterladen"
        Me.Info.Width = 5
        '
        'Download
        '
        Me.Download.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        DataGridViewCellStyle58.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle58.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle58.NullValue = False
        DataGridViewCellStyle58.SelectionBackColor = System.Drawing.Color.White
        Me.Download.DefaultCellStyle = DataGridViewCellStyle58
        Me.Download.HeaderText = "Herunterladen?"
        Me.Download.Name = "Download"
        Me.Download.Visible = False
        Me.Download.Width = 5
        '
        'Check
        '
        Me.Check.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle59.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle59.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle59.SelectionBackColor = System.Drawing.Color.White
        Me.Check.DefaultCellStyle = DataGridViewCellStyle59
        Me.Check.HeaderText = "Check"
        Me.Check.Name = "Check"
        Me.Check.ReadOnly = True
        Me.Check.VisitedLinkColor = System.Drawing.Color.Blue
        Me.Check.Width = 5
        '
        'install
        '
        Me.install.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle60.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle60.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle60.SelectionForeColor = System.Drawing.Color.Black
        Me.install.DefaultCellStyle = DataGridViewCellStyle60
        Me.install.HeaderText = "Installieren"
        Me.install.MinimumWidth = 30
        Me.install.Name = "install"
        Me.install.ReadOnly = True
        Me.install.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.install.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.install.Visible = False
        Me.install.VisitedLinkColor = System.Drawing.Color.Blue
        Me.install.Width = 30
        '
        'open_folder
        '
        Me.open_folder.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        DataGridViewCellStyle61.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle61.BackColor = System.Drawing.Color.White
        DataGridViewCellStyle61.SelectionBackColor = System.Drawing.Color.White
        DataGridViewCellStyle61.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.open_folder.DefaultCellStyle = DataGridViewCellStyle61
        Me.open_folder.HeaderText = "Open_Folder"
        Me.open_folder.Name = "open_folder"
        Me.open_folder.ReadOnly = True
        Me.open_folder.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'Konfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.Background
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(924, 687)
        Me.Controls.Add(Me.Panel_Main)
        Me.Controls.Add(Me.Panel_Header)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(940, 726)
        Me.Name = "Konfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ContextMenu_icon_tray.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.Panel_Main.ResumeLayout(False)
        Me.Panel_other_downloads.ResumeLayout(False)
        Me.Panel_Up_Down1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel_Up_Down2.ResumeLayout(False)
        Me.Panel_settings.ResumeLayout(False)
        Me.Panel_settings.PerformLayout()
        Me.Panel_bottom.ResumeLayout(False)
        Me.Panel_cmd_exit.ResumeLayout(False)
        CType(Me.DGV_Installed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Header.ResumeLayout(False)
        Me.Panel_left_Header.ResumeLayout(False)
        Me.Panel_left_Header.PerformLayout()
        Me.Panel_CF_Logo.ResumeLayout(False)
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
