<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Kein_Update
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Kein_Update))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cmd_Close = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Timer_einblenden = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_ausblenden = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_auto_ausblenden = New System.Windows.Forms.Timer(Me.components)
        Me.cmd_Details = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = My.Resources.Resources.quarozo_logo
        Me.PictureBox1.Location = New System.Drawing.Point(66, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(233, 50)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'cmd_Close
        '
        Me.cmd_Close.BackColor = System.Drawing.Color.White
        Me.cmd_Close.Image = My.Resources.Resources.Cancel
        Me.cmd_Close.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_Close.Location = New System.Drawing.Point(201, 162)
        Me.cmd_Close.Name = "cmd_Close"
        Me.cmd_Close.Size = New System.Drawing.Size(152, 45)
        Me.cmd_Close.TabIndex = 1
        Me.cmd_Close.Text = "Meldung schließen"
        Me.cmd_Close.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmd_Close.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(92, 112)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(182, 14)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Alle Programme sind aktuell!"
        '
        'Timer_einblenden
        '
        Me.Timer_einblenden.Interval = 3
        '
        'Timer_ausblenden
        '
        Me.Timer_ausblenden.Interval = 3
        '
        'Timer_auto_ausblenden
        '
        Me.Timer_auto_ausblenden.Interval = 10000
        '
        'cmd_Details
        '
        Me.cmd_Details.BackColor = System.Drawing.Color.White
        Me.cmd_Details.Image = My.Resources.Resources.Help
        Me.cmd_Details.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_Details.Location = New System.Drawing.Point(12, 162)
        Me.cmd_Details.Name = "cmd_Details"
        Me.cmd_Details.Size = New System.Drawing.Size(152, 45)
        Me.cmd_Details.TabIndex = 4
        Me.cmd_Details.Text = "Details anzeigen"
        Me.cmd_Details.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmd_Details.UseVisualStyleBackColor = False
        '
        'Kein_Update
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.DarkCyan
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(365, 260)
        Me.Controls.Add(Me.cmd_Details)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmd_Close)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Kein_Update"
        Me.Opacity = 0.85R
        Me.ShowInTaskbar = False
        Me.Text = "Update"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_Close As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Timer_einblenden As System.Windows.Forms.Timer
    Friend WithEvents Timer_ausblenden As System.Windows.Forms.Timer
    Friend WithEvents Timer_auto_ausblenden As System.Windows.Forms.Timer
    Friend WithEvents cmd_Details As System.Windows.Forms.Button
End Class
