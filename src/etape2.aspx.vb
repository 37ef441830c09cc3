' When the URL parameters contain "e2" and ProConEns is positive, the page loads the formation
' rows for ProConEns and the saved format/option pairs for UrlParams("y"). On first load it binds
' the "F" rows to the Fmt list. On postback it builds a ProUniFmt from the chosen format and the
' ticked checkboxes, saves it unless Statut.EtaVer is set, and redirects to etape3 on success.
' Whatever the path, RenderOptions then writes the "UF" rows as checkbox HTML into ListeOptions,
' preselecting the right format and its ticked options.
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports ZalriliaWeb.Librairies
Imports Fw5_WebSys.Validation
Imports ZalriliaWeb.Commun
Imports ZalriliaWeb.Commun.Enumerations
Imports System.Text

Public Class etape2
    Inherits BasePage

    ''' <summary>
    ''' Only ever appended to by RenderOptions, one div per format group.
    ''' </summary>
    Public ListeOptions As New StringBuilder
    ''' <summary>
    ''' Set to True only when at least one ProConEnsFmt row exists.
    ''' </summary>
    Public IsFormations As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim val As New Validate
        ' Starts valid, so the error script at the end runs only after a failed Update.
        val.Is = True

        Dim strFmtOk As String = String.Empty
        Dim listFmtOk As New List(Of String)

        Dim oProUniFmtSelectedToSave As ProUniFmt = Nothing

        If Not UrlParams Is Nothing Then
            If UrlParams.ContainsKey("e2") Then
                If ProConEns > 0 Then
                    Using repo As New RepositoryDAO(CurrentManager.StringConnection)
                        Dim options = repo.Prospect_ProConEnsFmt_GetList(ProConEns)
                        If Not options Is Nothing AndAlso options.Count > 0 Then
                            IsFormations = True
                        End If

                        ' Saved format/option pairs, used below to preselect the format and tick
                        ' checkboxes.
                        Dim fmtOk = repo.Prospect_ProUniFmt_GetList(UrlParams("y"))

                        If IsPostBack = False Then
                            'Binding
                            Fmt.DataSource = options.Where(Function(t) t.FmtUniFmt = "F").ToList
                            Fmt.DataTextField = "DesInt"
                            Fmt.DataValueField = "Fmt"
                            Fmt.DataBind()

                        Else 'ON FAIT LE TALON
                            ' Postback path: builds the record to save from the posted dropdown
                            ' value, with UniFmt left empty.
                            oProUniFmtSelectedToSave = New ProUniFmt
                            oProUniFmtSelectedToSave.ProConEns = ProConEns
                            oProUniFmtSelectedToSave.Fmt = Fmt.SelectedValue
                            oProUniFmtSelectedToSave.UniFmt = ""

                            'Ajout de tous les options possibles checkés

                            Dim colOptions = Request.Form.AllKeys.Where(Function(o) o.StartsWith(oProUniFmtSelectedToSave.Fmt & "|"))

                            ' Keys look like "Fmt|UniFmt". Matching on Fmt & "|" keeps format "A"
                            ' from taking "AB|X". For example, with "A" selected, "A|X" adds "X".
                            If Not colOptions Is Nothing AndAlso colOptions.Count > 0 Then
                                For Each opt In colOptions
                                    oProUniFmtSelectedToSave.Options.Add(opt.Split("|")(1))
                                Next
                            End If

                            ' When EtaVer is set nothing is saved, and the dropdown and checkboxes
                            ' are disabled.
                            If Not Statut.EtaVer Then

                                val = repo.Update(oProUniFmtSelectedToSave)

                                If val.Is Then
                                    ' Passing True ends the response, so nothing below runs after
                                    ' a successful save.
                                    Response.Redirect("etape3.aspx?v=" + CurrentManager.EncryptUrlParams("y=" & ProConEns.ToString & "&x=" + Ele.ToString + "&t=" + TelCon.TelCon + "&e3=1&mode=" & UrlParams("mode"), True))
                                End If

                            End If

                        End If

                        ' A failed or skipped save keeps the posted format selected, while ticks
                        ' still come from the stored pairs in fmtOk.
                        If Not oProUniFmtSelectedToSave Is Nothing Then

                            strFmtOk = oProUniFmtSelectedToSave.Fmt.Trim

                            If Not fmtOk Is Nothing AndAlso fmtOk.Count > 0 Then
                                listFmtOk.AddRange(fmtOk.Select(Function(o) o.Fmt.Trim & "|" & o.UniFmt.Trim).ToList)
                            End If

                            ' If the value is absent, FindByValue gives Nothing, IndexOf gives -1
                            ' and the selection clears.
                            Fmt.SelectedIndex = Fmt.Items.IndexOf(Fmt.Items.FindByValue(strFmtOk))

                        Else

                            If Not fmtOk Is Nothing AndAlso fmtOk.Count > 0 Then
                                ' With no postback, the first saved record decides which format
                                ' group is shown.
                                strFmtOk = fmtOk.FirstOrDefault.Fmt.Trim
                                listFmtOk.AddRange(fmtOk.Select(Function(o) o.Fmt.Trim & "|" & o.UniFmt.Trim).ToList)
                                Fmt.SelectedIndex = Fmt.Items.IndexOf(Fmt.Items.FindByValue(strFmtOk))
                            End If

                        End If

                        ' Only "UF" rows become checkboxes; "F" rows fill the dropdown.
                        RenderOptions(options.Where(Function(t) t.FmtUniFmt = "UF").ToList, strFmtOk, listFmtOk)

                    End Using
                End If
            End If
        End If

        Fmt.Enabled = Not Statut.EtaVer

        If Not val.Is AndAlso val.Messages.Count > 0 Then
            CurrentManager.Script.Append(" DI.error.read(" & val.ReadMessages() & ",'Nous avons détecté des erreurs...');")
        End If
    End Sub

    ''' <summary>
    ''' Expects options grouped by Fmt: each change of Fmt closes the previous div and opens a new
    ''' one.
    ''' </summary>
    Public Sub RenderOptions(options As List(Of Prospect_ProConEnsFmt_GetListResult), fmtSelected As String, optionsSelected As List(Of String))

        ' {0}=Fmt, {1}=UniFmt, {2}=checked attribute, {3}=label. The name "Fmt|UniFmt" is what
        ' Page_Load reads back from Request.Form.
        Dim htmlCheck As String = "<label class=""checkbox""><input type=""checkbox"" id=""{0}|{1}"" " & If(Statut.EtaVer, "disabled=""disabled""", "") & " name=""{0}|{1}"" value=""{1}"" {2} /><span>{3}</span></label>"

        Dim fmtCourant As String = String.Empty

        For Each option1 In options

            If fmtCourant <> option1.Fmt Then

                'On ferme le précédent
                If Not String.IsNullOrWhiteSpace(fmtCourant) Then ListeOptions.AppendLine("</div>")

                ' With no selected format only the first group is visible; otherwise only the
                ' group equal to fmtSelected.
                If (String.IsNullOrWhiteSpace(fmtCourant) AndAlso String.IsNullOrWhiteSpace(fmtSelected)) OrElse fmtSelected = option1.Fmt Then
                    ListeOptions.AppendLine("<div class=""options"" style=""display:block;"" id=""Options_" & option1.Fmt & """ >")
                Else
                    ListeOptions.AppendLine("<div class=""options"" style=""display:none;"" id=""Options_" & option1.Fmt & """ >")
                End If

                fmtCourant = option1.Fmt

            End If

            If Not optionsSelected Is Nothing AndAlso optionsSelected.Count > 0 Then
                ' Entries have the same "Fmt|UniFmt" shape built from fmtOk in Page_Load.
                If optionsSelected.Contains(fmtCourant & "|" & option1.UniFmt) Then
                    ListeOptions.AppendLine(String.Format(htmlCheck, option1.Fmt, option1.UniFmt, " checked=""checked"" ", option1.DesInt))
                Else
                    ListeOptions.AppendLine(String.Format(htmlCheck, option1.Fmt, option1.UniFmt, "", option1.DesInt))
                End If
            Else
                ListeOptions.AppendLine(String.Format(htmlCheck, option1.Fmt, option1.UniFmt, "", option1.DesInt))
            End If

        Next

        ' Closes the last open group; an empty list writes nothing.
        If options.Count > 0 Then
            ListeOptions.AppendLine("</div>")
        End If

    End Sub

End Class
