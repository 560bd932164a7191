''' <summary>
''' Dialog box that shows program information. When it loads, it puts the title into the window
''' caption and fills three labels. Konfig's info menu item opens it as a modal dialog, and the OK
''' button closes it.
''' </summary>
Public NotInheritable Class About

    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Name, Version und Copyright kommen aus den Assembly-Informationen.
        Me.Text = "Info über " & My.Application.Info.Title
        Me.LabelProductName.Text = My.Application.Info.ProductName
        Me.LabelVersion.Text = "Version " & My.Application.Info.Version.ToString
        Me.LabelCopyright.Text = My.Application.Info.Copyright
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
