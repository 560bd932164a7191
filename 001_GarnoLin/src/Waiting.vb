''' <summary>
''' Makes itself a fully opaque 128-pixel square centred on the point given by XLocationActual and
''' YLocationActual.
''' </summary>
Public Class Waiting

    Private Sub Waiting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Opacity = 1
        Me.Size = New Size(128, 128)
        abrunden(Me, 0, 0, 128, 128, 10)
        Me.Location = New Point(CInt(XLocationActual - (Me.Width / 2)), CInt(YLocationActual - (Me.Height / 2)))
    End Sub

End Class
