' Step one of a prospect's registration, reached through a link whose encrypted parameters carry
' an "e1" key. On first display the page fills the civility, country, diploma and situation lists,
' loads the record for Me.Ele, pushes it onto the controls through DataToScreen and keeps its
' encrypted status in the StaEle hidden field. On postback ScreenToData reads the controls back
' into a record, which is saved unless the stored status is INS or Statut.EtaVer is set. A
' successful pass redirects to etape2.aspx with new encrypted parameters, and failed saves send
' their messages to a client-side error script.
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports Fw5_Sys.Defaut
Imports Fw5_WebSys
Imports Fw5_WebSys.Validation

Public Class etape1
    Inherits BasePage

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        '====================================================================================
        '=== accés à la première étape au travers du lien envoyé par mail
        '=== le prospect à la possibilité de modifier ses informations ou de s'inscrire
        '=== si il fait une demande de modification ou d'inscription:
        ''''' StaEle=DEM
        ''''' EtaVer = true (impossible de modifier ses informations)
        ''''' EtaTra = false
        '''''        si il les modifie au préalable
        ''''' EtaVer = false       
        ''''' EtaTra = false
        ''''' @@@ si il revient par le menu il peut modifier  @@@
        Dim rtn As New Fw5_WebSys.Validation.Validate With {.Is = True}
        ' Without the "e1" key nothing is loaded or saved, rtn stays valid and the page renders
        ' with empty lists.
        If UrlParams IsNot Nothing AndAlso UrlParams.ContainsKey("e1") Then
            Using rp As New Repository.RepositoryDAO(CurrentManager.StringConnection)
                If Not IsPostBack Then
                    ' The "-1" entry comes first so that when DataToScreen finds no stored
                    ' civility, IndexOf returns -1, the selection is cleared and this placeholder
                    ' shows.
                    Civ.Items.Add(New ListItem("-- Sélectionnez--", "-1"))
                    Civ.Items.Add(New ListItem("Madame", "Mme"))
                    Civ.Items.Add(New ListItem("Mademoiselle", "Mlle"))
                    Civ.Items.Add(New ListItem("Monsieur", "M."))
                    Civ.DataBind()

                    ' One country list is fetched once and bound to both the residence and
                    ' nationality lists.
                    Dim payAll = rp.Admin_Pay_GetList
                    Pay.DataSource = payAll
                    Pay.DataTextField = "LibLon"
                    Pay.DataValueField = "Pay"
                    Pay.DataBind()

                    PayNat.DataSource = payAll
                    PayNat.DataTextField = "LibLon"
                    PayNat.DataValueField = "Pay"
                    PayNat.DataBind()

                    ' The False and True arguments produce the separate lists bound to Dip1 and
                    ' DipNivEtu.
                    Dip1.DataSource = rp.Admin_Dip_GetList(False)
                    Dip1.DataTextField = "LibLon"
                    Dip1.DataValueField = "Dip"
                    Dip1.DataBind()

                    DipNivEtu.DataSource = rp.Admin_Dip_GetList(True)
                    DipNivEtu.DataTextField = "LibLon"
                    DipNivEtu.DataValueField = "Dip"
                    DipNivEtu.DataBind()

                    SitPro.DataSource = rp.Admin_SitPro_GetList
                    SitPro.DataTextField = "LibLon"
                    SitPro.DataValueField = "SitPro"
                    SitPro.DataBind()

                    SitInd.DataSource = rp.Admin_SitInd_GetList
                    SitInd.DataTextField = "LibLon"
                    SitInd.DataValueField = "SitInd"
                    SitInd.DataBind()

                    Dim ProEleT = rp.Prospect_ProEle_GetSingle(Me.Ele)

                    ' With no record found, the controls keep their list defaults and no status is
                    ' written to the hidden field.
                    If ProEleT IsNot Nothing Then
                        DataToScreen(ProEleT)
                        '===rapatriement système de statut
                        Statut.StaEle = ProEleT.StaEle
                        '=== sauvegarde du statut DEM si premiere saisie
                        StaEle.Value = CurrentManager.EncryptUrlParams("StaEle=" & Statut.StaEle, True)
                    End If
                Else
                    ' The status comes from the hidden field written at first display, not from a
                    ' fresh read. An INS status or Statut.EtaVer skips the update and leaves rtn
                    ' valid, so the redirect below still happens.
                    If CurrentManager.DecryptUrlParams(StaEle.Value, False)("StaEle") <> "INS" AndAlso Not Statut.EtaVer Then
                        ' Only the key is set here; every other field comes from ScreenToData.
                        Dim ProEleR = New ProEle With {.ProEle = Me.Ele}
                        rtn = rp.Update(Me.ScreenToData(ProEleR))
                    End If
                    If rtn.Is Then
                        '=== 2018-02-07 : persistance pour le retour
                        '=== 2018-04-27 : si le mode xt=1 est demandé alors tout se passe sans envoie de mail de minissiteleader :
                        '=== Page d'accueil prospect avec "Veuiller réserver votre place chez xxxx"
                        Dim mode = ""
                        ' The mode value is forwarded unchanged and is empty when the link carries
                        ' none.
                        If UrlParams.ContainsKey("mode") Then mode = UrlParams("mode")
                        ' Passes the contact, the prospect, the phone contact and the mode to
                        ' etape2, with e2=1 set alongside.
                        Dim vc = CurrentManager.EncryptUrlParams("y=" & ProConEns & "&x=" & Ele & "&t=" & TelCon.TelCon & "&e2=1&mode=" & mode, True)
                        Response.Redirect("etape2.aspx?v=" & vc)
                    End If
                End If
            End Using
        End If
        ' Messages are shown only when the save failed. A successful pass has already redirected
        ' before reaching this point.
        If Not rtn.Is AndAlso rtn.Messages.Count > 0 Then
            CurrentManager.Script.Append(" DI.error.read(" & rtn.ReadMessages & ",'Nous avons détecté des erreurs...');")
        End If
    End Sub

    ''' <summary>
    ''' Must run after the lists are bound, because each selection is found by value among the bound
    ''' items. It also locks every field when Statut.EtaVer is set.
    ''' </summary>
    Public Sub DataToScreen(ByVal proEle As ProEle)
        With proEle
            Civ.SelectedIndex = Civ.Items.IndexOf(Civ.Items.FindByValue(.Civ.Trim))
            Nom.Value = .Nom.Trim
            Pre.Value = .Pre.Trim
            NomJeuFil.Value = .NomJeuFil.Trim

            ' The birth date is stored as a number. Zero or less means no date and shows an empty
            ' field.
            If .DatNai > 0 Then
                DatNai.Value = Fw5_Sys.Defaut.Formatage.DateFromSql(.DatNai, False)
            Else
                DatNai.Value = ""
            End If
            VilNai.Value = .VilNai.Trim
            Ema.Value = .Ema.Trim
            Tel1.Value = .Tel1.Trim
            Tel2.Value = .Tel2.Trim
            PoiRem.Value = .PoiRem.Trim
            ComAdr.Value = .ComAdr.Trim
            NumVoi.Value = .NumVoi.Trim
            Voi.Value = .Voi.Trim
            LieDit.Value = .LieDit.Trim
            CodPos.Value = .CodPos.Trim
            Vil.Value = .Vil.Trim
            ' The "FRA" default is written back into the record object itself, not only into the
            ' list selection.
            If String.IsNullOrWhiteSpace(.PayNat) Then
                .PayNat = "FRA"
            End If
            If String.IsNullOrWhiteSpace(.Pay) Then
                .Pay = "FRA"
            End If

            PayNat.SelectedIndex = PayNat.Items.IndexOf(PayNat.Items.FindByValue(.PayNat.Trim))
            Pay.SelectedIndex = Pay.Items.IndexOf(Pay.Items.FindByValue(.Pay.Trim))

            DipNivEtu.SelectedIndex = DipNivEtu.Items.IndexOf(DipNivEtu.Items.FindByValue(.DipNivEtu.Trim))
            Dip1.SelectedIndex = Dip1.Items.IndexOf(Dip1.Items.FindByValue(.Dip1.Trim))
            SitPro.SelectedIndex = SitPro.Items.IndexOf(SitPro.Items.FindByValue(.SitPro.Trim))
            SitInd.SelectedIndex = SitInd.Items.IndexOf(SitInd.Items.FindByValue(.SitInd.Trim))

            NomEnf.Value = CStr(.NomEnf)

            ' The lists are server controls switched with Enabled, while the inputs are HTML
            ' controls switched with Disabled, so the two groups use opposite values.
            Civ.Enabled = Not Statut.EtaVer
            PayNat.Enabled = Not Statut.EtaVer
            Pay.Enabled = Not Statut.EtaVer
            DipNivEtu.Enabled = Not Statut.EtaVer
            Dip1.Enabled = Not Statut.EtaVer
            SitPro.Enabled = Not Statut.EtaVer
            SitInd.Enabled = Not Statut.EtaVer

            NomEnf.Disabled = Statut.EtaVer
            Nom.Disabled = Statut.EtaVer
            Pre.Disabled = Statut.EtaVer
            NomJeuFil.Disabled = Statut.EtaVer
            DatNai.Disabled = Statut.EtaVer
            VilNai.Disabled = Statut.EtaVer
            Ema.Disabled = Statut.EtaVer
            Tel1.Disabled = Statut.EtaVer
            Tel2.Disabled = Statut.EtaVer
            PoiRem.Disabled = Statut.EtaVer
            ComAdr.Disabled = Statut.EtaVer
            NumVoi.Disabled = Statut.EtaVer
            Voi.Disabled = Statut.EtaVer
            LieDit.Disabled = Statut.EtaVer
            CodPos.Disabled = Statut.EtaVer
            Vil.Disabled = Statut.EtaVer
        End With
    End Sub

    ''' <summary>
    ''' Copies every control onto the given record and returns that same object.
    ''' </summary>
    Public Function ScreenToData(ByVal ProEle As ProEle) As ProEle
        Dim d As Date
        With ProEle
            .Civ = Civ.SelectedValue
            .Nom = Nom.Value
            .Pre = Pre.Value
            .NomJeuFil = NomJeuFil.Value
            ' A blank or unparseable date is stored as 0, which DataToScreen shows as an empty
            ' field.
            If Not String.IsNullOrWhiteSpace(DatNai.Value) AndAlso Date.TryParse(DatNai.Value, d) Then
                .DatNai = Formatage.DateToSql(d)
            Else
                .DatNai = 0
            End If
            ' Built from the displayed civility text, for example Madame, "nom " and "pre" give
            ' "MADAME NOM PRE". If the placeholder is still selected, its text becomes the prefix.
            .DesAdr = Civ.SelectedItem.Text.ToUpper & " " & .Nom.Trim.ToUpper & " " & .Pre.Trim.ToUpper
            .VilNai = VilNai.Value
            .PoiRem = PoiRem.Value
            .NumVoi = NumVoi.Value
            .Voi = Voi.Value
            .ComAdr = ComAdr.Value
            .LieDit = LieDit.Value
            .CodPos = CodPos.Value
            .Vil = Vil.Value
            .Tel2 = Tel2.Value
            .Tel1 = Tel1.Value
            .Ema = Ema.Value
            .Pay = Pay.SelectedValue
            .PayNat = PayNat.SelectedValue
            .DipNivEtu = DipNivEtu.SelectedValue
            .Dip1 = Dip1.SelectedValue
            .SitPro = SitPro.SelectedValue
            .SitInd = SitInd.SelectedValue
            ' Non-numeric input leaves NomEnf at 0, because TryParse sets its output to zero when
            ' it fails.
            Integer.TryParse(NomEnf.Value, .NomEnf)
            ' Every save from this page sets StaAdr to 1.
            .StaAdr = 1
        End With
        Return ProEle
    End Function

End Class
