' Stand-in for the data access of the maker's ZalriLiaWeb.DAL library (no registry serves it):
' the stored procedures the pages call, as parameterised SQL over SQLite (Mono.Data.Sqlite),
' mapped by Dapper. The tables are in stubs/db/schema.sql.
Imports System.Data
Imports Dapper
Imports Fw5_WebSys.Validation
Imports Mono.Data.Sqlite

Namespace ZalriLiaWeb.DAL.Repository
    Public Class RepositoryDAO
        Implements IDisposable

        Private ReadOnly mConnection As IDbConnection

        Public Sub New(connectionString As String)
            mConnection = New SqliteConnection(connectionString)
            mConnection.Open()
        End Sub

        Private Function Rows(Of T)(sql As String, Optional param As Object = Nothing) As List(Of T)
            Return mConnection.Query(Of T)(sql, param).ToList()
        End Function

        Private Function Row(Of T)(sql As String, Optional param As Object = Nothing) As T
            Return mConnection.QueryFirstOrDefault(Of T)(sql, param)
        End Function

        ''' <summary>Saving step N brings the request to step N + 1 at least.</summary>
        Private Sub Reach(where As String, etape As Integer, param As Object)
            Dim values As New DynamicParameters(param)
            values.Add("etape", etape)
            mConnection.Execute("UPDATE ProConEns SET EtaDI = MAX(EtaDI, @etape) WHERE " & where, values)
        End Sub

        Private Shared Function Refuse(fieldName As String, description As String) As Validate
            Dim result As New Validate
            result.Messages.Add(New Validate.Message With {.FieldName = fieldName, .Description = description})
            Return result
        End Function

        Friend Function Ecole_GetSingle() As Ecole
            Return Row(Of Ecole)("SELECT * FROM Ecole LIMIT 1")
        End Function

        ''' <summary>The advisor and StatutDI, the request's state as XML.</summary>
        Public Function Prospect_TelCon_GetSingle(telCon As String, proConEns As Integer) As Prospect_TelCon_GetSingleResult
            Return Row(Of Prospect_TelCon_GetSingleResult)(
                "SELECT t.TelCon, t.Nom, t.Ema, t.Tel1, t.Tel2, t.UrlLisQue, c.DatCon, c.LisQueOri, c.ProEle, " &
                "'<StatutDI><EtaDI>' || c.EtaDI || '</EtaDI><EtaVer>' || c.EtaVer || '</EtaVer><EtaVal>' || c.EtaVal || " &
                "'</EtaVal><Etranger>' || (e.Pay NOT IN ('', 'FRA')) || '</Etranger></StatutDI>' AS StatutDI " &
                "FROM ProConEns c JOIN TelCon t ON t.TelCon = c.TelCon JOIN ProEle e ON e.ProEle = c.ProEle " &
                "WHERE c.TelCon = @telCon AND c.ProConEns = @proConEns", New With {telCon, proConEns})
        End Function

        Public Function Prospect_ProEle_GetSingle(ele As Integer) As ProEle
            Return Row(Of ProEle)("SELECT * FROM ProEle WHERE ProEle = @ele", New With {ele})
        End Function

        Public Function Admin_Pay_GetList() As List(Of Admin_List_GetListResult)
            Return Rows(Of Admin_List_GetListResult)("SELECT Pay, LibLon FROM Pay ORDER BY LibLon")
        End Function

        ''' <summary>nivEtu: the study levels, otherwise the diplomas.</summary>
        Public Function Admin_Dip_GetList(nivEtu As Boolean) As List(Of Admin_List_GetListResult)
            Return Rows(Of Admin_List_GetListResult)("SELECT Dip, LibLon FROM Dip WHERE NivEtu = @nivEtu ORDER BY Dip", New With {nivEtu})
        End Function

        Public Function Admin_SitPro_GetList() As List(Of Admin_List_GetListResult)
            Return Rows(Of Admin_List_GetListResult)("SELECT SitPro, LibLon FROM SitPro ORDER BY LibLon")
        End Function

        Public Function Admin_SitInd_GetList() As List(Of Admin_List_GetListResult)
            Return Rows(Of Admin_List_GetListResult)("SELECT SitInd, LibLon FROM SitInd ORDER BY LibLon")
        End Function

        ''' <summary>The request's courses ("F") and their options ("UF"), grouped by course.</summary>
        Public Function Prospect_ProConEnsFmt_GetList(proConEns As Integer) As List(Of Prospect_ProConEnsFmt_GetListResult)
            Return Rows(Of Prospect_ProConEnsFmt_GetListResult)("SELECT Fmt, UniFmt, FmtUniFmt, DesInt FROM ProConEnsFmt " &
                "WHERE ProConEns = @proConEns ORDER BY rowid", New With {proConEns})
        End Function

        ''' <summary>The chosen course (first, with an empty UniFmt) and its chosen options.</summary>
        Public Function Prospect_ProUniFmt_GetList(proConEns As Integer) As List(Of Prospect_ProUniFmt_GetListResult)
            Return Rows(Of Prospect_ProUniFmt_GetListResult)("SELECT Fmt, UniFmt FROM ProUniFmt WHERE ProConEns = @proConEns ORDER BY UniFmt", New With {proConEns})
        End Function

        ''' <summary>The request as the summary, step 3 and the quote read it; the price is that of
        ''' the chosen course and options.</summary>
        Public Function Prospect_Information(proConEns As Integer) As Prospect_InformationResult
            Return Row(Of Prospect_InformationResult)(
                "SELECT c.*, e.Civ, e.Nom, e.Pre, e.Ema, e.Tel1, e.NumVoi, e.Voi, e.CodPos, e.Vil, " &
                "t.Nom AS TelConNom, t.Tel1 AS TelConTel1, t.Ema AS TelConEma, " &
                "(SELECT f.DesInt FROM ProUniFmt u JOIN ProConEnsFmt f ON f.ProConEns = u.ProConEns AND f.Fmt = u.Fmt AND f.UniFmt = '' " &
                " WHERE u.ProConEns = c.ProConEns AND u.UniFmt = '') AS DesFmt, " &
                "(SELECT IFNULL(SUM(f.Mon), 0) FROM ProUniFmt u JOIN ProConEnsFmt f ON f.ProConEns = u.ProConEns AND f.Fmt = u.Fmt AND f.UniFmt = u.UniFmt " &
                " WHERE u.ProConEns = c.ProConEns) AS MonDevFmt, " &
                "(SELECT LibLon FROM ProConEnsForFin WHERE ProConEns = c.ProConEns AND ForFin = c.ForFin) AS LibForFin, " &
                "IFNULL(a.LibLon, '') AS LibModRegAco, IFNULL(m.LibLon, '') AS LibModRegMen " &
                "FROM ProConEns c JOIN ProEle e ON e.ProEle = c.ProEle JOIN TelCon t ON t.TelCon = c.TelCon " &
                "LEFT JOIN ModReg a ON a.ModReg = c.ModRegAco LEFT JOIN ModReg m ON m.ModReg = c.ModRegMen " &
                "WHERE c.ProConEns = @proConEns", New With {proConEns})
        End Function

        ''' <summary>The school's payment modes, the same for every request.</summary>
        Public Function Prospect_ModReg_GetList(proConEns As Integer) As List(Of Prospect_ModReg_GetListResult)
            Return Rows(Of Prospect_ModReg_GetListResult)("SELECT * FROM ModReg")
        End Function

        ''' <summary>The school's due days, the same for every request.</summary>
        Public Function Conseiller_ProConEnsJouEch_GetList(proConEns As Integer) As List(Of Conseiller_ProConEnsJouEch_GetListResult)
            Return Rows(Of Conseiller_ProConEnsJouEch_GetListResult)("SELECT * FROM JouEch ORDER BY JouEch")
        End Function

        ''' <summary>The formulas of one mode (all, or only forFin); Act marks the request's chosen one, and each row
        ''' carries the request's stored due day and payment modes.</summary>
        Public Function Conseiller_ProConEnsForFin_GetList(proConEns As Integer, forFin As Object, mode As Integer) As List(Of Conseiller_ProConEnsForFin_GetListResult)
            Return Rows(Of Conseiller_ProConEnsForFin_GetListResult)(
                "SELECT f.*, CASE WHEN CAST(f.ForFin AS TEXT) = c.ForFin THEN 'O' ELSE 'N' END AS Act, c.JouEch, c.ModRegAco, c.ModRegMen " &
                "FROM ProConEnsForFin f JOIN ProConEns c ON c.ProConEns = f.ProConEns " &
                "WHERE f.ProConEns = @proConEns AND f.Mode = @mode AND (@forFin IS NULL OR f.ForFin = @forFin) ORDER BY f.ForFin", New With {proConEns, forFin, mode})
        End Function

        Public Function Conseiller_ProFin_GetList(proConEns As Integer) As List(Of Conseiller_ProFin_GetListResult)
            Return Rows(Of Conseiller_ProFin_GetListResult)("SELECT * FROM ProFin WHERE ProConEns = @proConEns ORDER BY ProFin DESC, Ind", New With {proConEns})
        End Function

        Public Function Conseiller_ProFin_Clear(proConEns As Integer) As Boolean
            mConnection.Execute("UPDATE ProFin SET Chk = 0 WHERE ProConEns = @proConEns", New With {proConEns})
            Return True
        End Function

        ''' <summary>Marks the chosen proposal: 1 when done, -9 when no such row.</summary>
        Public Function Conseiller_ProFin_Update(proFin As Integer, ind As Integer) As Integer
            Return If(mConnection.Execute("UPDATE ProFin SET Chk = 1 WHERE ProFin = @proFin AND Ind = @ind", New With {proFin, ind}) = 1, 1, -9)
        End Function

        ''' <summary>Records the request as sent: 1 when done, -1 when it was sent already.</summary>
        Public Function Prospect_ProConEns_Validate(proConEns As Integer, autRec As String, ParamArray files As String()) As Integer
            Dim param As New DynamicParameters(New With {proConEns, autRec, .PieJoiNom = String.Join("|", files.Skip(10))})
            For i = 1 To 10
                param.Add("PieJoi" & i, files(i - 1))
            Next
            Return If(mConnection.Execute("UPDATE ProConEns SET EtaVal = 1, EtaDI = 5, AutRec = @autRec, PieJoi1 = @PieJoi1, PieJoi2 = @PieJoi2, " &
                "PieJoi3 = @PieJoi3, PieJoi4 = @PieJoi4, PieJoi5 = @PieJoi5, PieJoi6 = @PieJoi6, PieJoi7 = @PieJoi7, PieJoi8 = @PieJoi8, " &
                "PieJoi9 = @PieJoi9, PieJoi10 = @PieJoi10, PieJoiNom = @PieJoiNom WHERE ProConEns = @proConEns AND EtaVal = 0", param) = 1, 1, -1)
        End Function

        Public Function Admin_ParGen_GetSingle() As Admin_ParGen_GetSingleResult
            Return Row(Of Admin_ParGen_GetSingleResult)("SELECT * FROM ParGen LIMIT 1")
        End Function

        Public Function Admin_ModEma_GetSingleByTypMod(typMod As Integer) As Admin_ModEma_GetSingleByTypModResult
            Return Row(Of Admin_ModEma_GetSingleByTypModResult)("SELECT * FROM ModEma WHERE TypMod = @typMod", New With {typMod})
        End Function

        ''' <summary>Refuses what DoControl refuses; saves the rest, StaEle aside.</summary>
        Public Function Update(item As ProEle) As Validate
            Dim result = item.DoControl(Nothing)
            If Not result.Is Then Return result
            mConnection.Execute("UPDATE ProEle SET Civ = @Civ, Nom = @Nom, Pre = @Pre, NomJeuFil = @NomJeuFil, DatNai = @DatNai, " &
                "VilNai = @VilNai, Ema = @Ema, Tel1 = @Tel1, Tel2 = @Tel2, PoiRem = @PoiRem, ComAdr = @ComAdr, NumVoi = @NumVoi, " &
                "Voi = @Voi, LieDit = @LieDit, CodPos = @CodPos, Vil = @Vil, PayNat = @PayNat, Pay = @Pay, DipNivEtu = @DipNivEtu, " &
                "Dip1 = @Dip1, SitPro = @SitPro, SitInd = @SitInd, NomEnf = @NomEnf, DesAdr = @DesAdr, StaAdr = @StaAdr " &
                "WHERE ProEle = @ProEle", item)
            Reach("ProEle = @ProEle", 2, item)
            Return result
        End Function

        ''' <summary>Replaces the chosen course and options.</summary>
        Public Function Update(item As ProUniFmt) As Validate
            If String.IsNullOrWhiteSpace(item.Fmt) Then Return Refuse("Fmt", "Veuillez choisir une formation.")
            mConnection.Execute("DELETE FROM ProUniFmt WHERE ProConEns = @ProConEns", item)
            For Each uniFmt In {""}.Concat(item.Options)
                mConnection.Execute("INSERT INTO ProUniFmt VALUES (@ProConEns, @Fmt, @uniFmt)", New With {item.ProConEns, item.Fmt, uniFmt})
            Next
            Reach("ProConEns = @ProConEns", 3, item)
            Return New Validate With {.Is = True}
        End Function

        ''' <summary>Saves the payment choices; with IsControlForFin an empty ForFin is refused.</summary>
        Public Function Update(item As ProConEns) As Validate
            If item.IsControlForFin AndAlso String.IsNullOrWhiteSpace(item.ForFin) Then Return Refuse("formule", "Veuillez choisir une formule de financement.")
            mConnection.Execute("UPDATE ProConEns SET ForFin = @ForFin, NomMen = CASE WHEN @NomMen > 0 THEN @NomMen ELSE NomMen END, " &
                "ModRegAco = @ModRegAco, ModRegMen = @ModRegMen, JouEch = @JouEch WHERE ProConEns = @ProConEns", item)
            Reach("ProConEns = @ProConEns", 4, item)
            Return New Validate With {.Is = True}
        End Function

        Public Function Create(item As ProEleEma) As Validate
            mConnection.Execute("INSERT INTO ProEleEma VALUES (@EmaId, @ProEle, @TelCon, @Ema, @DatMaj, @Des, @Obs)", item)
            Return New Validate With {.Is = True}
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mConnection.Dispose()
        End Sub
    End Class
End Namespace
