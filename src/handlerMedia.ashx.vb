' This handler sends a file as a download. It decrypts the "v" query value into parameters, then
' either reads a stored media file named by "f" or, when "frafin" is present, fills a fixed PDF
' template with prospect and financing data. ManagerCurrent and the parameter dictionary are
' per-request instance fields, set at the start of ProcessRequest and read by the later steps. The
' resulting bytes are written with an attachment header that uses "f" as the file name.
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports ZalriliaWeb.Cryptography
Imports ZalriliaWeb.Commun
Imports ZalriliaWeb.Librairies.Pdf
Imports System.IO
Imports ZalriliaWeb.Commun.Ressources
Public Class handlerMedia
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState
    Private mManagerCurrent As ZalriliaWeb.Librairies.Managers.ManagerCurrent
    Private mParams As Dictionary(Of String, String)
    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        Dim bPdf As Byte() = Nothing

        mManagerCurrent = New ZalriliaWeb.Librairies.Managers.ManagerCurrent(context.Request, False)
        If Not String.IsNullOrWhiteSpace(context.Request("v")) Then
            mParams = mManagerCurrent.DecryptUrlParams(context.Request("v"), False)
        End If

        ' When no parameters were obtained, an exception ends the request before any output is
        ' written.
        If (mParams Is Nothing) Then

            Throw New Exception("")

        Else

            Dim FilePath As String
            Dim TemplatePath As String
            Using oFilesManager As New FilesManager(mManagerCurrent.RessourcePath, mManagerCurrent.Themes.Name)
                ' Path.GetFileName keeps only the last segment of "f", so the file is looked up in
                ' the media repository folder whatever directories "f" names. "f" must be present,
                ' or the lookup throws.
                Dim sFileName As String = Path.GetFileName(mParams("f"))
                If String.IsNullOrEmpty(sFileName) Then
                    FilePath = ""
                Else
                    FilePath = oFilesManager.GetUrlForSaving(Fw5_Sys.Files.FileManager.EFolderEnvironnement.ApplicationRoot, oFilesManager.GetFolderName(FilesManager.ETypeFile.File_Media_Repository), sFileName)
                End If
                TemplatePath = Path.Combine(mManagerCurrent.RessourcePath, mManagerCurrent.Themes.Name, oFilesManager.GetFolderName(FilesManager.ETypeFile.File_Template), "FranFinanceDevis.pdf")
            End Using

            If mParams.ContainsKey("frafin") Then

                ' The dictionary string is converted to Integer, so a non-numeric "ProConEns"
                ' throws.
                Dim idProConEns As Integer = mParams("ProConEns")
                Dim iTopProFin As Integer

                ' Clearing FilePath lets the generated PDF win over any stored file at the final
                ' read step.
                FilePath = ""

                Using oRepository As New RepositoryDAO(mManagerCurrent.StringConnection)
                    Dim info As Prospect_InformationResult = oRepository.Prospect_Information(idProConEns)

                    Using oPdfManager As New PdfManager

                        oPdfManager.Params.Add("EleNom", info.Civ & " " & info.Nom & " " & info.Pre)
                        oPdfManager.Params.Add("Fmt", info.DesFmt)
                        ' MonDevCon starts at "0" so the field has a value even when no financing
                        ' row matches. The loop overwrites it.
                        oPdfManager.Params.Add("MonDevCon", 0.ToString)
                        oPdfManager.Params.Add("TelConNom", info.TelConNom)
                        oPdfManager.Params.Add("TelConAdr", "Tel:" & info.TelConTel1 & vbNewLine & "@:" & info.TelConEma)
                        oPdfManager.Params.Add("Reference", "TC:" & info.TelCon & "-" & _
                                                            "DI:" & idProConEns.ToString & "-" & _
                                                            "Ele :" & info.ProEle & "-" & Date.Now.ToShortDateString)

                        Dim lConseiller_ProFin_GetListResults As List(Of Conseiller_ProFin_GetListResult) = oRepository.Conseiller_ProFin_GetList(idProConEns)
                        Dim Appor As String = ""
                        ' Rows are taken in descending ProFin, and only those sharing the highest
                        ' value are used. For ProFin values 3, 3, 1, the first row sets iTopProFin
                        ' to 3, both rows with 3 are written, and the loop exits at 1.
                        For Each cpf As Conseiller_ProFin_GetListResult In lConseiller_ProFin_GetListResults.OrderByDescending(Function(t) t.ProFin)

                            If (iTopProFin = 0) Then
                                iTopProFin = cpf.ProFin
                            End If

                            If (iTopProFin <> cpf.ProFin) Then
                                Exit For
                            End If

                            ' MonDevCon is set before the type check, so a skipped unchecked row
                            ' still updates it, and the last row processed wins.
                            oPdfManager.Params.Item("MonDevCon") = FormatCurrency(cpf.MonDevFmt, 2)
                            ' TypProFin selects the field suffix: 5 gives "3" and 8 gives "1". Any
                            ' other value gives "2" and is written only when Chk is set.
                            Select Case cpf.TypProFin
                                Case 5
                                    Appor = "3"
                                Case 8
                                    Appor = "1"
                                Case Else
                                    Appor = "2"
                                    If Not cpf.Chk Then
                                        Continue For
                                    End If
                            End Select

                            oPdfManager.Params.Add("Apport" & Appor, FormatCurrency(cpf.MonAppPer, 2))
                            oPdfManager.Params.Add("ApportModRegAco" & Appor, If(cpf.MonAppPer = 0.00, "", info.LibModRegAco.Trim & " de " & FormatCurrency(cpf.MonAppPer, 2)))
                            ' For example, MonDevFmt 1200 and MonAppPer 200 give 1000 as the
                            ' amount to finance.
                            oPdfManager.Params.Add("MontantAFinancer" & Appor, FormatCurrency(cpf.MonDevFmt - cpf.MonAppPer, 2))
                            oPdfManager.Params.Add("Nb" & Appor, cpf.NomMen)
                            oPdfManager.Params.Add("Taux" & Appor, cpf.TauDeb & "%")
                            oPdfManager.Params.Add("TAEG" & Appor, cpf.TEG & "%")
                            oPdfManager.Params.Add("Montant" & Appor, FormatCurrency(cpf.MonDevMen, 2))
                            oPdfManager.Params.Add("Credit" & Appor, FormatCurrency(cpf.CouCre, 2))
                            oPdfManager.Params.Add("Total" & Appor, FormatCurrency(cpf.CouTot, 2))

                        Next

                        oPdfManager.FullTemplateName = TemplatePath
                        oPdfManager.LockFields = True
                        oPdfManager.Merge()

                        bPdf = oPdfManager.PdfStreamDatas

                    End Using

                End Using

            End If

            ' In the media branch the stored file is read whole into memory. When neither branch
            ' produced bytes, the response stays empty.
            If Not String.IsNullOrWhiteSpace(FilePath) Then bPdf = File.ReadAllBytes(FilePath)

            If Not (bPdf Is Nothing) Then
                context.Response.AppendHeader("content-disposition", "attachment; filename=" & mParams("f"))
                context.Response.BinaryWrite(bPdf)
            End If

        End If
    End Sub

    ''' <summary>
    ''' This returns False because mManagerCurrent and mParams hold per-request state, which a
    ''' shared handler would mix between requests.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
