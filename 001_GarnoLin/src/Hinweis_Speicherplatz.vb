''' <summary>
''' Dialog form that, when loaded, passes its 564 x 150 size to abrunden, centers on its parent, and
''' closes on btn_cancel_dl.
''' </summary>
Public Class Hinweis_Speicherplatz
    Private Sub Hinweis_Speicherplatz_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Same 564 x 150 as ClientSize, so change both together.
        abrunden(Me, 0, 0, 564, 150, 20)
        CenterToParent()
    End Sub
    Private Sub btn_cancel_dl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel_dl.Click
        ' Closing is the button's only action; nothing else is saved or reset here.
        Me.Close()
    End Sub
End Class
