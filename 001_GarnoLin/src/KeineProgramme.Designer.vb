<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KeineProgramme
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(KeineProgramme))
        Me.cmd_Details = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmd_Close = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Timer_einblenden = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_ausblenden = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_auto_ausblenden = New System.Windows.Forms.Timer(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Label2 = New System.Windows.Forms.Label()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmd_Details
        '
        Me.cmd_Details.Image = My.Resources.Resources.Help
        Me.cmd_Details.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_Details.Location = New System.Drawing.Point(12, 147)
        Me.cmd_Details.Name = "cmd_Details"
        Me.cmd_Details.Size = New System.Drawing.Size(152, 45)
        Me.cmd_Details.TabIndex = 12
        Me.cmd_Details.Text = "Details anzeigen"
        Me.cmd_Details.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmd_Details.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(23, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(313, 14)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Es wurden keine installierten Programme erkannt."
        '
        'cmd_Close
        '
        Me.cmd_Close.Image = My.Resources.Resources.Cancel
        Me.cmd_Close.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_Close.Location = New System.Drawing.Point(201, 147)
        Me.cmd_Close.Name = "cmd_Close"
        Me.cmd_Close.Size = New System.Drawing.Size(152, 45)
        Me.cmd_Close.TabIndex = 10
        Me.cmd_Close.Text = "Meldung schließen"
        Me.cmd_Close.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmd_Close.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Image = My.Resources.Resources.quarozo_logo
        Me.PictureBox1.Location = New System.Drawing.Point(66, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(233, 50)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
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
        'Timer1
        '
        Me.Timer1.Interval = 3
        '
        'Timer2
        '
        Me.Timer2.Interval = 3
        '
        'Timer3
        '
        Me.Timer3.Interval = 10000
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(48, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(268, 14)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Bitte melden Sie sich bei QuaroZo!"
        '
        'KeineProgramme
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.IndianRed
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(365, 211)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmd_Details)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmd_Close)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "KeineProgramme"
        Me.Opacity = 0.85R
        Me.ShowInTaskbar = False
        Me.Text = "KeineProgramme"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmd_Details As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmd_Close As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Timer_einblenden As System.Windows.Forms.Timer
    Friend WithEvents Timer_ausblenden As System.Windows.Forms.Timer
    Friend WithEvents Timer_auto_ausblenden As System.Windows.Forms.Timer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
