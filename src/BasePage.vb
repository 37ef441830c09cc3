' Serves as the common base for pages that show a multi-step registration flow. During PreInit it
' builds the current manager, applies the theme, loads the cached Ecole and hands both to the
' master page. It then decrypts the "v" query value into parameters, reads the numeric "y" and "x"
' ids, and, when "t" is present, loads the TelCon record and parses its status XML into a
' StatutDI. RenderStep, GetMessageLocked and GetSideBar produce HTML from that status and record,
' so they depend on PreInit having filled them first.
Imports Fw5_Sys.Defaut
Imports ZalriliaWeb.Commun.Modules
Imports ZalriliaWeb.Commun.Controles
Imports ZalriliaWeb.Commun.Utility
Imports ZalriliaWeb.Librairies.Managers
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml.Linq
Imports System.Text
Imports System.Configuration
Imports System.Net
Imports System.Xml

Public Class BasePage
    Inherits Page

    ''' <summary>
    ''' Parameters decrypted from the "v" query value; stays Nothing when "v" is absent or blank.
    ''' </summary>
    Private mvarParamsUrl As Dictionary(Of String, String)
    Private mvarEcoleCurrent As Ecole
    ''' <summary>
    ''' Filled only when PreInit finds a TelCon record whose StatutDI text is not blank; otherwise
    ''' stays Nothing.
    ''' </summary>
    Private mStatutDI As StatutDI
    Private mvarProConEns As Integer
    Private mvarEle As Integer

    Public Property CurrentManager As ManagerCurrent
    Public Property TelCon As Prospect_TelCon_GetSingleResult

    Public ReadOnly Property UrlParams() As Dictionary(Of String, String)
        Get
            Return mvarParamsUrl
        End Get
    End Property
    Public ReadOnly Property UrlCryptage() As String
        Get
            Return Request("v")
        End Get
    End Property
    Public ReadOnly Property UrlServiceData As String
        Get
            Return "../Services/DataHandler.ashx?"
        End Get
    End Property
    Public ReadOnly Property UrlServiceFile As String
        Get
            Return "../Services/FilesHandler.ashx?"
        End Get
    End Property

    Public ReadOnly Property EcoleCurrent As Ecole
        Get
            Return mvarEcoleCurrent
        End Get
    End Property

    Public Property ReturnLink As String
    Public Property ReadOnlyLink As String

    Public ReadOnly Property Statut() As StatutDI
        Get
            Return mStatutDI
        End Get
    End Property

    Public ReadOnly Property GetServerName As String
        Get
            Return System.Net.Dns.GetHostName
        End Get
    End Property

    Public ReadOnly Property ProConEns As Integer
        Get
            Return mvarProConEns
        End Get
    End Property

    Public ReadOnly Property Ele As Integer
        Get
            Return mvarEle
        End Get
    End Property

    ''' <summary>
    ''' Runs in PreInit because the page Theme can only be assigned at this stage of the page life
    ''' cycle.
    ''' </summary>
    Protected Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        Me.CurrentManager = New ManagerCurrent(Request, False)

        If Not Me.CurrentManager Is Nothing Then
            ' The theme is set only on pages without a master page.
            If Me.Master Is Nothing Then Me.Theme = Me.CurrentManager.Themes.Name

            Using cache As New CachedDatas(Me.CurrentManager)
                mvarEcoleCurrent = cache.load(Me.Cache)
            End Using

            ' The master page is cast to Site, so any master used with these pages must be of that
            ' type.
            If Not Me.Master Is Nothing Then
                CType(Me.Master, Site).CurrentManager = Me.CurrentManager
                CType(Me.Master, Site).EcoleCurrent = mvarEcoleCurrent
            End If
        End If

        If Not String.IsNullOrWhiteSpace(Request("v")) Then
            ' This decryption must finish before SetStatutDi runs, because SetStatutDi reads
            ' UrlParams.
            mvarParamsUrl = CurrentManager.DecryptUrlParams(Request("v"), False)
        End If

        If Not mvarParamsUrl Is Nothing Then
            ' The decrypted parameters must contain "y" and "x" with integer text; "t" is
            ' optional.
            mvarProConEns = CInt(mvarParamsUrl("y"))
            mvarEle = CInt(mvarParamsUrl("x"))

            If mvarParamsUrl.ContainsKey("t") Then
                Using oRepository As New RepositoryDAO(Me.CurrentManager.StringConnection)
                    TelCon = oRepository.Prospect_TelCon_GetSingle(mvarParamsUrl("t"), mvarProConEns)


                    If Not TelCon Is Nothing AndAlso Not String.IsNullOrWhiteSpace(TelCon.StatutDI) Then
                        mStatutDI = SetStatutDi(TelCon.StatutDI)

                        ' Gestion du téléphone quand il est étranger
                        If Not mStatutDI Is Nothing AndAlso mStatutDI.Etranger = True Then
                            If Not String.IsNullOrWhiteSpace(TelCon.Tel1) Then
                                ' The first character is dropped and "0033" is put in front, so
                                ' "0612345678" becomes "0033612345678".
                                TelCon.Tel1 = "0033" & TelCon.Tel1.Substring(1)
                            End If
                            If Not String.IsNullOrWhiteSpace(TelCon.Tel2) Then
                                TelCon.Tel2 = "0033" & TelCon.Tel2.Substring(1)
                            End If
                        End If
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds five step links. With EtaDI = 2, step 1 gets "validate", step 2 "success", and steps
    ''' 3 to 5 get an empty class; the step equal to etape gets "badge-info". Needs Statut to be
    ''' set.
    ''' </summary>
    Public Function RenderStep(etape As Integer) As String
        Dim result As New StringBuilder()
        Dim checked As String = "success"
        Dim validate As String = "validate"
        Dim item As String = "<a href=""{4}""><span class=""brand etape {0}""><span class=""badge {1}"">{2}</span>{3}</span></a>"
        Dim linkReadOnly As String = String.Empty
        ' Sets ReadOnlyLink and ReturnLink for the current step; the return value is not used
        ' here.
        CreateLinkReadOnly(etape)

        result.Append("<div class=""navbar etape"">")
        result.Append("     <div class=""navbar-inner"">")

        ' checked starts as "success" and is cleared once the loop passes the step number equal to
        ' EtaDI, so only step EtaDI keeps "success".
        If mStatutDI.EtaDI = 0 Then checked = ""
        ' When EtaDI is 5, each step links to its own page using parameters encrypted for that
        ' step; otherwise the link is "#".
        If mStatutDI.EtaDI = 5 Then linkReadOnly = CreateLinkReadOnly(0)
        result.Append(String.Format(item, IIf(mStatutDI.EtaDI > 1, validate, checked), IIf(etape = 1, "badge-info", ""), "1", "Etat civil", IIf(mStatutDI.EtaDI = 5, "etape1.aspx?v=" & linkReadOnly, "#")))
        If mStatutDI.EtaDI = 1 Then checked = ""
        If mStatutDI.EtaDI = 5 Then linkReadOnly = CreateLinkReadOnly(1)
        result.Append(String.Format(item, IIf(mStatutDI.EtaDI > 2, validate, checked), IIf(etape = 2, "badge-info", ""), "2", "Formation", IIf(mStatutDI.EtaDI = 5, "etape2.aspx?v=" & linkReadOnly, "#")))
        If mStatutDI.EtaDI = 2 Then checked = ""
        If mStatutDI.EtaDI = 5 Then linkReadOnly = CreateLinkReadOnly(2)
        result.Append(String.Format(item, IIf(mStatutDI.EtaDI > 3, validate, checked), IIf(etape = 3, "badge-info", ""), "3", "Modalité règlement", IIf(mStatutDI.EtaDI = 5, "etape3.aspx?v=" & linkReadOnly, "#")))
        If mStatutDI.EtaDI = 3 Then checked = ""
        If mStatutDI.EtaDI = 5 Then linkReadOnly = CreateLinkReadOnly(3)
        result.Append(String.Format(item, IIf(mStatutDI.EtaDI > 4, validate, checked), IIf(etape = 4, "badge-info", ""), "4", "Récapitulatif", IIf(mStatutDI.EtaDI = 5, "etape4.aspx?v=" & linkReadOnly, "#")))
        ' Step 5 keeps "success" only if checked survived the earlier steps (EtaDI is 4 or 5),
        ' EtaDI is not 4, and EtaVal is true.
        If Not (mStatutDI.EtaDI <> 4 AndAlso mStatutDI.EtaVal) Then checked = ""
        If mStatutDI.EtaDI = 5 Then linkReadOnly = CreateLinkReadOnly(4)
        result.Append(String.Format(item, checked, IIf(etape = 5, "badge-info", ""), "5", "Validation", IIf(mStatutDI.EtaDI = 5, "etape5.aspx?v=" & linkReadOnly, "#")))
        ' The loop above overwrote ReadOnlyLink and ReturnLink for every step, so they are rebuilt
        ' here for the current step.
        If mStatutDI.EtaDI = 5 Then CreateLinkReadOnly(etape)

        result.Append(" </div>")
        result.Append("</div>")

        Return result.ToString
    End Function

    ''' <summary>
    ''' Returns the sent notice when EtaVal is true. Otherwise it returns the read-mode or locked
    ''' warning when EtaVer is true, and an empty string when it is not.
    ''' </summary>
    Public Function GetMessageLocked() As String
        If Not mStatutDI.EtaVal Then
            ' Test sur la consultation
            If mStatutDI.EtaVer Then
                ' A "mode" parameter of "1" means read mode, which also forces EtaVer to true in
                ' SetStatutDi.
                If Not Me.UrlParams Is Nothing AndAlso Me.UrlParams.ContainsKey("mode") AndAlso Me.UrlParams("mode") = "1" Then Return "<div class=""alert alert-block alert-warning fade in""><h4 class=""alert-heading"">Avertissement :</h4>Vous êtes en mode lecture. Vous n'avez pas les droits de modifications</div>"
                Return "<div class=""alert alert-block alert-warning fade in""><h4 class=""alert-heading"">Avertissement :</h4>La demande d'inscription est verrouillée. Pour modifier les données, veuillez le signaler à votre conseiller. </div>"
            Else
                Return ""
            End If
        Else
            Return "<div class=""alert alert-block alert-succes fade in""><h4 class=""alert-heading"">Information :</h4>La demande d'inscription est envoyée.</div>"
        End If
    End Function

    ''' <summary>
    ''' Reads from TelCon, so it requires PreInit to have loaded a record from a "t" parameter.
    ''' </summary>
    Public Function GetSideBar() As String
        Dim result As New StringBuilder
        With result
            .AppendLine("<h5>Identifiant</h5>")
            .AppendLine("<hr/>")
            .AppendLine("<p><i class=""icon-flag""></i>N° Dossier : <strong> " & ProConEns.ToString() & "</strong></p>")
            .AppendLine("<p><i class=""icon-th-large""></i>N° Elève : <strong> " & Ele.ToString() & "</strong></p>")
            .AppendLine("<br/>")

            .AppendLine("<h5>Conseiller</h5>")
            .AppendLine("<hr/>")
            .AppendLine("<p><i class=""icon-user""></i>" & TelCon.Nom & "</p>")
            If Not String.IsNullOrWhiteSpace(TelCon.Ema) Then .AppendLine("<p><i class=""icon-envelope""></i>" & TelCon.Ema & "</p>")
            If Not String.IsNullOrWhiteSpace(TelCon.Tel1) Then .AppendLine("<p><i class=""icon-map-marker""></i>" & TelCon.Tel1 & "</p>")

            .AppendLine("<hr/>")
            .AppendLine("<h5>Questionnaire d'orientation</h5>")
            .AppendLine("<p>Veuillez remplir le questionnaire d'orientation pour valider votre demande d'inscription en cliquant sur le lien suivant :")
            Using questionnaire As New Questionnaire(Me.CurrentManager, TelCon.LisQueOri, TelCon.ProEle)
                questionnaire.DatCon = TelCon.DatCon
                .AppendLine("<a href=""" & questionnaire.getUrl(TelCon.UrlLisQue, False) & """ target=""_blank"">Questionnaire</a></p>")
            End Using

            ' The IsDebug app setting must exist and convert with CBool, for example "True" or
            ' "False".
            If CBool(ConfigurationManager.AppSettings.Item("IsDebug")) Then .AppendLine("<p style=""" & " color: #15B9F0;font-weight: bold;line-height: 40px;" & """>Mode debug activé" & "</p>")

        End With

        Return result.ToString
    End Function

    ''' <summary>
    ''' Parses XML whose root element's children are named EtaDI, EtaVer, EtaVal or Etranger; other
    ''' child names are ignored and their fields keep their defaults. Malformed XML makes LoadXml
    ''' throw.
    ''' </summary>
    Private Function SetStatutDi(item As String) As StatutDI
        Dim xml As New XmlDocument
        Dim result As New StatutDI

        xml.LoadXml(item)

        For Each node As XmlNode In xml.DocumentElement.ChildNodes
            Select Case node.Name
                Case "EtaDI" : result.EtaDI = CInt(node.InnerText)
                Case "EtaVer"
                    ' A "mode" of "1" makes EtaVer true whatever the stored value is.
                    If UrlParams.ContainsKey("mode") Then
                        result.EtaVer = (UrlParams("mode") = "1" OrElse Formatage.BooleanFromSql(node.InnerText))
                    Else
                        result.EtaVer = Formatage.BooleanFromSql(node.InnerText)
                    End If
                Case "EtaVal" : result.EtaVal = Formatage.BooleanFromSql(node.InnerText)
                ' Only the exact text "1" counts as true here, unlike the other flags, which go
                ' through BooleanFromSql.
                Case "Etranger" : result.Etranger = (node.InnerText = "1")

            End Select
        Next

        Return result
    End Function

    ''' <summary>
    ''' Encrypts the current y, x, t and mode values. ReadOnlyLink gets flag e(etape+1) and
    ''' ReturnLink gets e(etape-1), so etape = 2 produces "&amp;e3=1" and "&amp;e1=1".
    ''' </summary>
    Private Function CreateLinkReadOnly(etape As Integer) As String
        Dim mode As String = String.Empty
        If UrlParams.ContainsKey("mode") Then
            mode = UrlParams("mode")
        End If
        Me.ReadOnlyLink = Me.CurrentManager.EncryptUrlParams("y=" & mvarProConEns & "&x=" & mvarEle & "&t=" & TelCon.TelCon & "&e" & (etape + 1) & "=1&mode=" & mode, True)
        Me.ReturnLink = Me.CurrentManager.EncryptUrlParams("y=" & mvarProConEns & "&x=" & mvarEle & "&t=" & TelCon.TelCon & "&e" & (etape - 1) & "=1&mode=" & mode, True)
        Return Me.ReadOnlyLink
    End Function

    ''' <summary>
    ''' Holds the flags read from the status XML for the current registration.
    ''' </summary>
    Public Class StatutDI
        Public Property EtaDI As Integer
        Public Property EtaVal As Boolean
        Public Property EtaVer As Boolean
        Public Property StaEle As String
        Public Property Etranger As Boolean
    End Class
End Class
