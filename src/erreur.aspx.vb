''' <summary>
''' Error page that adds no behaviour beyond BasePage's PreInit processing.
''' </summary>
Public Class erreur
    Inherits BasePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
