' The page loads only when the URL parameters hold "x", "y" and "e5", with "x" and "y" parsing as
' integers and "y" above zero. It then builds an encrypted ReturnLink and loads the prospect
' record for "y" into Prospect. Any missing or invalid parameter leaves both ReturnLink and
' Prospect unset.
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports ZalriliaWeb.Cryptography
Imports ZalriliaWeb.Commun
Imports ZalriliaWeb.Librairies.Pdf
Imports ZalriliaWeb.Commun.Ressources
Public Class etape5
    Inherits BasePage
    Public Property Prospect As Prospect_InformationResult
    Public Property LinkPaiement As String = String.Empty
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim idProConEns, idEle As Integer

        If UrlParams IsNot Nothing Then
            If UrlParams.ContainsKey("y") AndAlso UrlParams.ContainsKey("x") AndAlso UrlParams.ContainsKey("e5") Then
                If Integer.TryParse(UrlParams("x"), idEle) AndAlso Integer.TryParse(UrlParams("y"), idProConEns) Then
                    If idProConEns > 0 Then
                        ' The link re-encrypts the same identifiers together with "t" and "mode"
                        ' and adds "e4=1".
                        ReturnLink = CurrentManager.EncryptUrlParams("y=" & idProConEns.ToString & "&x=" & idEle.ToString & "&t=" & UrlParams("t") & "&e4=1&mode=" & UrlParams("mode"), True)

                        Dim oRepository As New RepositoryDAO(CurrentManager.StringConnection)
                        Try
                            Prospect = oRepository.Prospect_Information(idProConEns)
                        Finally
                            ' The Finally block disposes the repository even when the query
                            ' throws.
                            If Not oRepository Is Nothing Then oRepository.Dispose()
                        End Try

                    End If
                End If
            End If
        End If

    End Sub
End Class
