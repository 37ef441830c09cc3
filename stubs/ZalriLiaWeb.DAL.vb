' Stand-in for the entities of the maker's ZalriLiaWeb.DAL library (no registry serves it):
' the tables and query results that the pages read, over the SQLite database of stubs/db/.
Imports Fw5_WebSys.Validation

Namespace ZalriLiaWeb.DAL
    Public Class ProEle
        Public Property ProEle As Integer
        Public Property Civ As String = ""
        Public Property Nom As String = ""
        Public Property Pre As String = ""
        Public Property NomJeuFil As String = ""
        Public Property DatNai As Integer
        Public Property VilNai As String = ""
        Public Property Ema As String = ""
        Public Property Tel1 As String = ""
        Public Property Tel2 As String = ""
        Public Property PoiRem As String = ""
        Public Property ComAdr As String = ""
        Public Property NumVoi As String = ""
        Public Property Voi As String = ""
        Public Property LieDit As String = ""
        Public Property CodPos As String = ""
        Public Property Vil As String = ""
        Public Property PayNat As String = ""
        Public Property Pay As String = ""
        Public Property DipNivEtu As String = ""
        Public Property Dip1 As String = ""
        Public Property SitPro As String = ""
        Public Property SitInd As String = ""
        Public Property NomEnf As Integer
        Public Property StaEle As String = ""
        Public Property DesAdr As String = ""
        Public Property StaAdr As Integer

        ''' <summary>The identity that sending the request needs; context is not used here.</summary>
        Public Function DoControl(context As Object) As Validate
            Dim result As New Validate With {.Is = True}
            Dim required = {({"Civ", Civ, "La civilité est obligatoire."}), ({"Nom", Nom, "Le nom est obligatoire."}),
                            ({"Pre", Pre, "Le prénom est obligatoire."}), ({"DatNai", If(DatNai > 0, "1", ""), "La date de naissance est obligatoire."}),
                            ({"Ema", Ema, "L'email est obligatoire."}), ({"Voi", Voi, "La voie de l'adresse est obligatoire."}),
                            ({"CodPos", CodPos, "Le code postal est obligatoire."}), ({"Vil", Vil, "La ville est obligatoire."})}
            For Each field In required
                If String.IsNullOrWhiteSpace(field(1)) OrElse field(1) = "-1" Then
                    result.Is = False
                    result.Messages.Add(New Validate.Message With {.FieldName = field(0), .Description = field(2)})
                End If
            Next
            Return result
        End Function
    End Class

    Public Class ProUniFmt
        Public Property ProConEns As Integer
        Public Property Fmt As String
        Public Property UniFmt As String
        Public Property Options As New List(Of String)
    End Class

    Public Class ProConEns
        Public Property ProConEns As Integer
        Public Property ForFin As String
        Public Property NomMen As Integer
        Public Property ModRegAco As String
        Public Property ModRegMen As String
        Public Property JouEch As Byte
        Public Property IsControlForFin As Boolean
    End Class

    Public Class ProEleEma
        Public Property EmaId As String
        Public Property ProEle As Integer
        Public Property TelCon As String
        Public Property Ema As String
        Public Property DatMaj As Integer
        Public Property Des As String
        Public Property Obs As String
    End Class

    Public Class ModEma
        Public Property TypMod As Integer
        Public Property Tit As String
        Public Property Des As String
        Public Property Obs As String
    End Class

    Public Class Ecole
        Public Property Nom As String
        Public Property Email As String
        Public Property Adr As String
        Public Property Tel As String
    End Class

    ''' <summary>Held by the pages' session field; this site never fills it.</summary>
    Public Class Eleve_Session_GetSingleResult
    End Class

    Public Class Prospect_TelCon_GetSingleResult
        Public Property TelCon As String
        Public Property Nom As String
        Public Property Ema As String
        Public Property Tel1 As String
        Public Property Tel2 As String
        Public Property DatCon As Integer
        Public Property LisQueOri As String
        Public Property UrlLisQue As String
        Public Property ProEle As Integer
        Public Property StatutDI As String
    End Class

    Public Class Admin_List_GetListResult
        Public Property Pay As String
        Public Property Dip As String
        Public Property SitPro As String
        Public Property SitInd As String
        Public Property LibLon As String
    End Class

    Public Class Prospect_ProConEnsFmt_GetListResult
        Public Property Fmt As String
        Public Property UniFmt As String
        Public Property FmtUniFmt As String
        Public Property DesInt As String
    End Class

    Public Class Prospect_ProUniFmt_GetListResult
        Public Property Fmt As String
        Public Property UniFmt As String
    End Class

    Public Class Prospect_InformationResult
        Public Property ProConEns As Integer
        Public Property ProEle As Integer
        Public Property TelCon As String
        Public Property Civ As String
        Public Property Nom As String
        Public Property Pre As String
        Public Property Ema As String
        Public Property Tel1 As String
        Public Property NumVoi As String
        Public Property Voi As String
        Public Property CodPos As String
        Public Property Vil As String
        Public Property FraFin As String
        Public Property DesFmt As String
        Public Property MonDevFmt As Decimal
        Public Property LibForFin As String
        Public Property NomMen As Integer
        Public Property LibModRegAco As String
        Public Property LibModRegMen As String
        Public Property JouEch As Integer
        Public Property TelConNom As String
        Public Property TelConTel1 As String
        Public Property TelConEma As String
        Public Property EtaVal As Integer
        Public Property AutRec As String
        Public Property PieJoi1 As String
        Public Property PieJoi2 As String
        Public Property PieJoi3 As String
        Public Property PieJoi4 As String
        Public Property PieJoi5 As String
        Public Property PieJoi6 As String
        Public Property PieJoi7 As String
        Public Property PieJoi8 As String
        Public Property PieJoi9 As String
        Public Property PieJoi10 As String
    End Class

    Public Class Prospect_ModReg_GetListResult
        Public Property ModReg As String
        Public Property LibLon As String
        Public Property ModRegAco As String
        Public Property ModRegMen As String
        Public Property LigAffAco As Integer
        Public Property LigAffMen As Integer
    End Class

    Public Class Conseiller_ProConEnsJouEch_GetListResult
        Public Property JouEch As Integer
        Public Property Aff As String
    End Class

    Public Class Conseiller_ProConEnsForFin_GetListResult
        Public Property ForFin As Integer
        Public Property LibLon As String
        Public Property ForFinPro As String
        Public Property Act As String
        Public Property KeyCry As String
        Public Property NomMen As Integer
        Public Property TauRem As Decimal
        Public Property MonApp As Decimal
        Public Property MonMen As Decimal
        Public Property MonTot As Decimal
        Public Property JouEch As Integer
        Public Property ModRegAco As String
        Public Property ModRegMen As String
    End Class

    Public Class Conseiller_ProFin_GetListResult
        Public Property ProFin As Integer
        Public Property Ind As Integer
        Public Property TypProFin As Integer
        Public Property Chk As Boolean
        Public Property MonDevFmt As Decimal
        Public Property MonAppPer As Decimal
        Public Property NomMen As Integer
        Public Property TauDeb As Decimal
        Public Property TEG As Decimal
        Public Property MonDevMen As Decimal
        Public Property CouCre As Decimal
        Public Property CouTot As Decimal
    End Class

    Public Class Admin_ParGen_GetSingleResult
        Public Property EmaEco As String
        Public Property FraFinEma As String
        Public Property MailSMTP As String
    End Class

    Public Class Admin_ModEma_GetSingleByTypModResult
        Public Property TypMod As Integer
        Public Property Tit As String
        Public Property Obs As String
    End Class
End Namespace
