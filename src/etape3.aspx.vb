' Code-behind for a step page where a formula and payment settings are chosen for the ProConEns
' taken from the URL parameters. Page_Load either saves the posted choice and redirects to
' etape4.aspx, or fills the ModRegAco, ModRegMen and JouEch drop-downs and binds one of two radio
' lists, depending on the prospect's FraFin. The two Render functions build those radio inputs,
' all named "formule" when selectable, with encrypted values. Page_Load decrypts the posted value
' with the same CLE_CRYPTAGE key.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports ZalriliaWeb.Librairies
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports Fw5_WebSys
Imports Fw5_WebSys.Validation
Imports ZalriliaWeb.Librairies.Managers
Imports Fw5_Sys
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Public Class etape3
    Inherits BasePage
    ''' <summary>
    ''' Loaded in Page_Load before anything else reads it; its FraFin value chooses between the
    ''' ListFranFinance and Formules lists.
    ''' </summary>
    Public Property Prospect As Prospect_InformationResult
    ''' <summary>
    ''' Left False unless the bound list has at least one row.
    ''' </summary>
    Public Property IsFormule As Boolean
    ''' <summary>
    ''' Starts True and becomes False as soon as one bound formula has a TauRem above zero.
    ''' </summary>
    Public Property MasquerColonneTauxRemise As Boolean = True

#Region "Events"

    ''' <summary>
    ''' Does nothing unless the URL carries "e3" and ProConEns is positive, but the three drop-downs
    ''' are enabled or disabled on every load anyway.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If UrlParams.ContainsKey("e3") Then
            If ProConEns > 0 Then
                Using dao As New RepositoryDAO(Me.CurrentManager.StringConnection)
                    ' Starts as valid, so the error script below only fires after a failed Update
                    ' on postback.
                    Dim valid As Validate = New Validate() With {.Is = True}
                    Dim itemProConEns As ProConEns = Nothing
                    Dim list As List(Of Prospect_ModReg_GetListResult)
                    Dim listJouEch As List(Of Conseiller_ProConEnsJouEch_GetListResult)
                    Me.Prospect = dao.Prospect_Information(ProConEns)
                    ' Saving happens only on postback while Statut.EtaVer is false; otherwise the
                    ' drop-downs are rebuilt from the database.
                    If IsPostBack And Not Statut.EtaVer Then
                        Dim MemoForFin As String = New Cryptography(ManagerCurrent.CLE_CRYPTAGE).Decrypt(Request.Form("formule"))
                        ' A ";" marks a value from RenderChoixFranFinance, "proFin;ind": the
                        ' ProFin choice is cleared, then stored with both integers. MemoForFin
                        ' then keeps only the proFin part.
                        If Not String.IsNullOrWhiteSpace(MemoForFin) AndAlso MemoForFin.Contains(";") Then
                            If dao.Conseiller_ProFin_Clear(ProConEns) Then
                                Dim tabForFin As String() = MemoForFin.Split(";"c)
                                Dim value = dao.Conseiller_ProFin_Update(CInt(tabForFin(0)), CInt(tabForFin(1)))
                                If value = 1 Then
                                ElseIf value = -9 Then
                                End If
                                MemoForFin = tabForFin(0)
                            End If
                        End If
                        Dim nomMen As Integer
                        ' A "-" marks a key from the Formules list, "ForFin-NomMen". For example
                        ' "12-3" gives nomMen 3 and MemoForFin "12".
                        If Not String.IsNullOrWhiteSpace(MemoForFin) AndAlso MemoForFin.Contains("-") Then
                            ' A formula is saved as its ForFin and its NomMen.
                            nomMen = CInt(MemoForFin.Split("-"c)(1))
                            MemoForFin = MemoForFin.Split("-"c)(0)
                        End If
                        Dim valeurJouEch As Integer
                        ' If JouEch has no numeric selection, TryParse leaves valeurJouEch at 0.
                        Integer.TryParse(JouEch.SelectedValue, valeurJouEch)
                        itemProConEns = New ProConEns With {.ProConEns = Me.ProConEns, .ForFin = MemoForFin, .NomMen = nomMen, .ModRegAco = ModRegAco.SelectedValue,
                           .ModRegMen = ModRegMen.SelectedValue, .JouEch = CByte(valeurJouEch), .IsControlForFin = True}
                        valid = dao.Update(itemProConEns)
                        If valid.Is Then
                            ' The True argument ends the response, so the code after this runs
                            ' only when Update fails.
                            Response.Redirect("etape4.aspx?v=" _
                                           & Me.CurrentManager.EncryptUrlParams("y=" & Me.ProConEns & "&x=" & Me.Ele.ToString() & "&e4=1&t=" & Me.TelCon.TelCon & "&mode=" & UrlParams("mode"), True), True)
                        End If
                    Else
                        list = dao.Prospect_ModReg_GetList(Me.ProConEns)
                        listJouEch = dao.Conseiller_ProConEnsJouEch_GetList(Me.ProConEns)
                        ModRegAco.Items.Clear()
                        ModRegMen.Items.Clear()
                        JouEch.Items.Clear()
                        ' Index 0 of both lists is an empty-valued placeholder, so index 1 below
                        ' is the first real payment mode in display order.
                        ModRegAco.Items.Add(New ListItem() With {.Value = "", .Text = "Sélectionnez"})
                        ModRegMen.Items.Add(New ListItem() With {.Value = "", .Text = "Sélectionnez"})

                        ' The same ModReg rows feed both lists, each filtered by its own flag and
                        ' sorted by its own display order.
                        For Each itemTemp In list.OrderBy(Function(t) t.LigAffAco)

                            If Fw5_Sys.Defaut.Formatage.BooleanFromSql(itemTemp.ModRegAco) Then

                                ModRegAco.Items.Add(New ListItem() With {.Value = itemTemp.ModReg, .Text = itemTemp.LibLon})

                            End If

                        Next

                        For Each itemTemp In list.OrderBy(Function(t) t.LigAffMen)

                            If Fw5_Sys.Defaut.Formatage.BooleanFromSql(itemTemp.ModRegMen) Then

                                ModRegMen.Items.Add(New ListItem() With {.Value = itemTemp.ModReg, .Text = itemTemp.LibLon})

                            End If

                        Next
                        ' JouEch gets no placeholder; only rows whose Aff flag is set are listed.
                        For Each itemTemp In listJouEch
                            If Fw5_Sys.Defaut.Formatage.BooleanFromSql(itemTemp.Aff) Then
                                JouEch.Items.Add(New ListItem() With {.Value = itemTemp.JouEch, .Text = itemTemp.JouEch})
                            End If
                        Next
                        ModRegMen.SelectedIndex = 1
                        ModRegAco.SelectedIndex = 1
                    End If

                    If valid.Is = False AndAlso valid.Messages.Count > 0 Then
                        ' ReadMessages output is inserted directly into the client script as the
                        ' first argument of DI.error.read.
                        Me.CurrentManager.Script.Append(" DI.error.read(" & valid.ReadMessages() & ",'Nous avons détecté des erreurs...');")
                    End If

                    ' Any FraFin other than "N" shows the ProFin list; "N" shows the Formules
                    ' list.
                    If Me.Prospect.FraFin <> "N" Then
                        Dim listProFin = dao.Conseiller_ProFin_GetList(ProConEns)
                        If listProFin.Count > 0 Then
                            Me.IsFormule = True
                        End If
                        Me.ListFranFinance.DataSource = listProFin.ToList()
                        Me.ListFranFinance.DataBind()

                    Else

                        ' Only rows with ForFinPro "O" are kept. If the call with 0 yields none,
                        ' it is repeated with 1.
                        Dim result = dao.Conseiller_ProConEnsForFin_GetList(ProConEns, Nothing, 0).Where(Function(t) t.ForFinPro = "O").ToList()

                        If result.Count = 0 Then
                            result = dao.Conseiller_ProConEnsForFin_GetList(ProConEns, Nothing, 1).Where(Function(t) t.ForFinPro = "O").ToList()
                        End If

                        If result IsNot Nothing AndAlso result.Count > 0 Then

                            Me.IsFormule = True

                            For Each itemTemp In result

                                ' The key uses the same "ForFin-NomMen" form that the postback
                                ' branch splits on "-", and it is encrypted with the same key used
                                ' for decryption.
                                itemTemp.KeyCry = New Cryptography(ManagerCurrent.CLE_CRYPTAGE).Encrypt(itemTemp.ForFin.ToString() & "-" & itemTemp.NomMen.ToString())

                            Next
                            ' The first row supplies the default NomMen and the default JouEch and
                            ' payment-mode selections.
                            Dim itemDefault = result.FirstOrDefault()
                            ' After a failed save, the posted ForFin is marked active again so the
                            ' radio stays checked. Its NomMen is sent to the client script.
                            If itemProConEns IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(itemProConEns.ForFin) Then
                                ' dans ce cas on sélectionne la sélection
                                result.Where(Function(o) o.ForFin = itemProConEns.ForFin).FirstOrDefault().Act = "O"
                                Me.CurrentManager.Script.Append("DI.nomMen=" & itemProConEns.NomMen.ToString() & ";")
                            Else
                                ' Otherwise the row already flagged Act "O" wins, and the first
                                ' row is the fallback.
                                Dim itemAct = result.Where(Function(t) t.Act = "O").FirstOrDefault()
                                If itemAct IsNot Nothing Then
                                    Me.CurrentManager.Script.Append("DI.nomMen = " & itemAct.NomMen.ToString() & ";")
                                Else
                                    Me.CurrentManager.Script.Append("DI.nomMen = " & itemDefault.NomMen.ToString() & ";")

                                End If

                            End If
                            ' IndexOf returns -1 when FindByValue finds nothing, and setting
                            ' SelectedIndex to -1 clears the selection.
                            JouEch.SelectedIndex = JouEch.Items.IndexOf(JouEch.Items.FindByValue(itemDefault.JouEch))
                            ' Blank modes leave the current selection, which is index 1 on a first
                            ' load.
                            If Not String.IsNullOrWhiteSpace(itemDefault.ModRegAco) Then
                                ModRegAco.SelectedIndex = ModRegAco.Items.IndexOf(ModRegAco.Items.FindByValue(itemDefault.ModRegAco))
                            End If

                            If Not String.IsNullOrWhiteSpace(itemDefault.ModRegMen) Then
                                ModRegMen.SelectedIndex = ModRegMen.Items.IndexOf(ModRegMen.Items.FindByValue(itemDefault.ModRegMen))
                            End If

                            For Each item In result
                                If item.TauRem > 0 Then
                                    Me.MasquerColonneTauxRemise = False
                                End If
                            Next

                            Me.Formules.DataSource = result
                            Me.Formules.DataBind()

                        End If

                    End If

                End Using

            End If
        End If
        ' This runs on every load, so when Statut.EtaVer is set the lists stay locked even without
        ' "e3".
        JouEch.Enabled = Not Statut.EtaVer
        ModRegAco.Enabled = Not Statut.EtaVer
        ModRegMen.Enabled = Not Statut.EtaVer
    End Sub

#End Region

#Region "Function"

    ''' <summary>
    ''' Builds one Formules radio whose value is the encrypted key posted back as "formule". The rel
    ''' attribute carries nomMen, and state "O" marks it checked.
    ''' </summary>
    Public Function RenderFormuleActivate(ByVal state As String, ByVal keyCry As String, ByVal nomMen As Integer, ByVal isLocked As Boolean) As String
        Dim locked As String = If(isLocked, "disabled=""disabled""", "")
        If state = "O" Then
            Return "<input type=""radio"" name=""formule"" " & locked & " class=""forfinRad"" rel=""" & nomMen & """ value=""" & keyCry & """ checked/>"
        Else
            Return "<input type=""radio"" name=""formule"" class=""forfinRad"" " & locked & " rel=""" & nomMen & """  value=""" & keyCry & """  />"
        End If
    End Function

    ''' <summary>
    ''' Builds one ListFranFinance radio. Only rows with ind other than 1 or 2 can be picked and
    ''' saved.
    ''' </summary>
    Public Function RenderChoixFranFinance(ByVal checked As Integer, ByVal proFin As Integer, ByVal ind As Integer, ByVal locked As Boolean) As String
        Dim isActive As String

        Dim lockedHtml As String = If(locked, "disabled=""disabled""", "")

        isActive = If(checked <> 0, "checked", "")
        Select Case ind
            ' Rows 1 and 2 are always shown checked and disabled under their own names "formule1"
            ' and "formule2". They never post as "formule".
            Case 1, 2
                Return "<input type=""radio"" disabled=""disabled"" name=""formule" & ind & """ class=""forfin"" checked/>"
            Case Else
                ' Encrypts "proFin;ind", for example "7;3", which on postback leads to
                ' Conseiller_ProFin_Update(7, 3). The input is checked when checked is nonzero.
                Return "<input type=""radio"" " & lockedHtml & " name=""formule"" class=""forfin"" value=""" & New Fw5_Sys.Cryptography(ManagerCurrent.CLE_CRYPTAGE).Encrypt(proFin & ";" & ind) & """ " & isActive & "/>"
        End Select
    End Function

#End Region

End Class
