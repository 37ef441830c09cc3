' On load, this master page writes the stylesheet links and the favicon tag into the page head,
' taking the theme name and image path from CurrentManager.
Imports System.Web.UI
Imports ZalriliaWeb.Librairies.Managers
Imports ZalriliaWeb.Commun.Prospection
Imports ZalriLiaWeb.DAL
Partial Public Class Site
    Inherits MasterPage

    ''' <summary>
    '''Instance du manager actuel
    ''' </summary>
    Public Property CurrentManager As ManagerCurrent

    Public Property SessionEleve As Eleve_Session_GetSingleResult

    Public Property EcoleCurrent As Ecole

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Appending the current hour as the "c" value changes the CSS URLs once an hour, so
        ' browsers refetch them at most hourly. CurrentManager must be set before Load, or the
        ' theme lines throw.
        HeaderCss.Text = "<link href=""../Contents/Css/bootstrap.min.css?c=" & Date.Now.Hour.ToString & """ rel=""stylesheet"" type=""text/css"" />"
        HeaderCss.Text &= "<link href=""../Contents/Css/commun.css?c=" & Date.Now.Hour.ToString & """ rel=""stylesheet"" type=""text/css"" />"
        HeaderCss.Text &= "<link href=""../App_Themes/" & CurrentManager.Themes.Name & "/Css/" & CurrentManager.Themes.Name & ".css?c=" & Date.Now.Hour.ToString & """ rel=""stylesheet"" type=""text/css"" />"
        HeadContent.Controls.Add(New LiteralControl("<link rel=""shortcut icon"" href=""" & CurrentManager.Themes.PathImages & "favicon.ico"">"))
    End Sub
End Class
