<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Hinweis_Speicherplatz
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btn_cancel_dl = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(0, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(564, 21)
        Me.Label2.TabIndex = 110
        Me.Label2.Text = "Es gelten folgende Grenzen nach dem Download:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.75!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(564, 41)
        Me.Label1.TabIndex = 109
        Me.Label1.Text = "Es konnten nicht alle Dateien heruntergeladen werden: zu wenig Speicherplatz!"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(0, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(564, 33)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "mind. 3 GB freier Speicher auf Server und diesem PC"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_cancel_dl
        '
        Me.btn_cancel_dl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_cancel_dl.BackColor = System.Drawing.Color.White
        Me.btn_cancel_dl.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btn_cancel_dl.Image = My.Resources.Resources.ok
        Me.btn_cancel_dl.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_cancel_dl.Location = New System.Drawing.Point(416, 102)
        Me.btn_cancel_dl.Name = "btn_cancel_dl"
        Me.btn_cancel_dl.Size = New System.Drawing.Size(100, 36)
        Me.btn_cancel_dl.TabIndex = 112
        Me.btn_cancel_dl.Text = "OK"
        Me.btn_cancel_dl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btn_cancel_dl.UseVisualStyleBackColor = False
        '
        'Hinweis_Speicherplatz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Red
        Me.ClientSize = New System.Drawing.Size(564, 150)
        Me.Controls.Add(Me.btn_cancel_dl)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Hinweis_Speicherplatz"
        Me.ShowInTaskbar = False
        Me.Text = "Hinweis_Speicherplatz"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btn_cancel_dl As System.Windows.Forms.Button
End Class
