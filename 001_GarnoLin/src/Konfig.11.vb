Imports System.IO

Partial Public Class Konfig
    Inherits System.Windows.Forms.Form

    Public Sub cmd_check_Click_1(sender As Object, e As EventArgs)
    End Sub

End Class
