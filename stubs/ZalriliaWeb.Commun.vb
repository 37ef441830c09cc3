' Stand-in for the maker's ZalriliaWeb.Commun library (no registry serves it): resource file
' locations, the cached school, the questionnaire link, the prospect's summary and mails, and
' the mailer over System.Net.Mail.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Net.Configuration
Imports System.Net.Mail
Imports System.Text
Imports System.Web
Imports System.Web.Caching
Imports Fw5_Sys.Files
Imports ZalriLiaWeb.DAL
Imports ZalriLiaWeb.DAL.Repository
Imports ZalriliaWeb.Librairies.Managers

Namespace ZalriliaWeb.Commun.Ressources
    ''' <summary>Files under the resource folder of the theme. Both environments name the same
    ''' physical folder here, so that what a page saves the handler serves.</summary>
    Public Class FilesManager
        Inherits FileManager
        Implements IDisposable

        Public Enum ETypeFile
            ProEle
            File_Media_Repository
            File_Template
        End Enum

        Private ReadOnly mRoot As String

        Public Sub New(ressourcePath As String, themeName As String)
            mRoot = Path.Combine(ressourcePath, themeName)
        End Sub

        Public Function GetFolderName(type As ETypeFile) As String
            Return If(type = ETypeFile.File_Template, "Templates", "Medias")
        End Function

        ''' <summary>The full path of fileName in folder ("\" turned into the platform's
        ''' separator); the folder is made when missing.</summary>
        Public Function GetUrlForSaving(environment As EFolderEnvironnement, folder As String, fileName As String) As String
            Dim dir = Path.Combine(mRoot, folder.Replace("\"c, Path.DirectorySeparatorChar))
            Directory.CreateDirectory(dir)
            Return Path.Combine(dir, fileName)
        End Function

        Public Sub Delete(folder As String, fileName As String)
            File.Delete(Path.Combine(folder, fileName))
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace ZalriliaWeb.Commun.Modules
    Public Class CachedDatas
        Implements IDisposable

        Private ReadOnly mManager As ManagerCurrent

        Public Sub New(manager As ManagerCurrent)
            mManager = manager
        End Sub

        ''' <summary>The school, read once and kept in the ASP.NET cache.</summary>
        Public Function load(cache As Cache) As Ecole
            Dim result = TryCast(cache("Ecole"), Ecole)
            If result Is Nothing Then
                Using repository As New RepositoryDAO(mManager.StringConnection)
                    result = repository.Ecole_GetSingle()
                End Using
                cache.Insert("Ecole", result)
            End If
            Return result
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Questionnaire
        Implements IDisposable

        Private ReadOnly mManager As ManagerCurrent
        Private ReadOnly mLisQueOri As String
        Private ReadOnly mProEle As Integer

        Public Property DatCon As Integer

        Public Sub New(manager As ManagerCurrent, lisQueOri As String, proEle As Integer)
            mManager = manager
            mLisQueOri = lisQueOri
            mProEle = proEle
        End Sub

        ''' <summary>The orientation questionnaire's link; with encrypt, its values travel in v.</summary>
        Public Function getUrl(baseUrl As String, encrypt As Boolean) As String
            Dim params = "q=" & mLisQueOri & "&e=" & mProEle & "&d=" & DatCon
            Return baseUrl & "?" & If(encrypt, "v=" & mManager.EncryptUrlParams(params, True), params)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Prospect
        Implements IDisposable

        Public Enum EFormatProspect
            Html
        End Enum

        Private ReadOnly mManager As ManagerCurrent
        Private ReadOnly mInfo As Prospect_InformationResult

        Public Property Modele As ModEma

        Public Sub New(manager As ManagerCurrent, info As Prospect_InformationResult)
            mManager = manager
            mInfo = info
        End Sub

        ''' <summary>Sends Modele, its values replaced, with the summary after it when withRecap;
        ''' typMod is not used by this stand-in.</summary>
        Public Function SendMail(typMod As Integer, from As String, [to] As String, withRecap As Boolean, values As Dictionary(Of String, String)) As Boolean
            Dim body As New StringBuilder(Modele.Obs)
            For Each value In values
                body.Replace(value.Key, value.Value)
            Next
            If withRecap Then body.Append(Recapitulatif(EFormatProspect.Html))
            Using mailer As New Mailer
                Return mailer.Create([to], from, Modele.Tit, body.ToString, "")
            End Using
        End Function

        ''' <summary>The request's summary: identity, course, price and payment.</summary>
        Public Function Recapitulatif(format As EFormatProspect) As String
            Dim payment = If(mInfo.FraFin = "O", "Financement Franfinance", If(mInfo.LibForFin, "")) &
                If(mInfo.NomMen > 0, " (" & mInfo.NomMen & " mensualité(s))", "")
            Dim rows = {
                ({"Identité", mInfo.Civ & " " & mInfo.Nom & " " & mInfo.Pre}),
                ({"Email", mInfo.Ema}), ({"Téléphone", mInfo.Tel1}),
                ({"Adresse", mInfo.NumVoi & " " & mInfo.Voi & " " & mInfo.CodPos & " " & mInfo.Vil}),
                ({"Formation", mInfo.DesFmt}), ({"Prix", FormatCurrency(mInfo.MonDevFmt, 2)}),
                ({"Règlement", payment}), ({"Acompte", mInfo.LibModRegAco}), ({"Mensualités", mInfo.LibModRegMen}),
                ({"Jour d'échéance", If(mInfo.JouEch > 0, mInfo.JouEch.ToString, "")})}
            Return "<table class=""table recapitulatif"">" &
                String.Concat(rows.Select(Function(r) "<tr><th>" & r(0) & "</th><td>" & HttpUtility.HtmlEncode(r(1)) & "</td></tr>")) & "</table>"
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class Mailer
        Implements IDisposable

        Public Property Headers As New NameValueCollection
        Public Property Server As String
        Public Property User As String
        Public Property Mdp As String

        ''' <summary>Sends an HTML mail; without Server, through the delivery set in Web.config.
        ''' False when sending fails.</summary>
        Public Function Create([to] As String, from As String, subject As String, htmlBody As String, attachment As String) As Boolean
            Try
                Using message As New MailMessage(from, [to], subject, htmlBody) With {.IsBodyHtml = True}
                    For Each key As String In Headers
                        message.Headers.Add(key, Headers(key))
                    Next
                    If Not String.IsNullOrEmpty(attachment) Then message.Attachments.Add(New Attachment(attachment))
                    Using client = If(String.IsNullOrEmpty(Server), New SmtpClient(), New SmtpClient(Server) With {.Credentials = New NetworkCredential(User, Mdp)})
                        ' Mono's SmtpClient reads no delivery method from the configuration: it is set here.
                        Dim configured = TryCast(ConfigurationManager.GetSection("system.net/mailSettings/smtp"), SmtpSection)
                        If String.IsNullOrEmpty(Server) AndAlso configured IsNot Nothing Then
                            client.DeliveryMethod = configured.DeliveryMethod
                            client.PickupDirectoryLocation = configured.SpecifiedPickupDirectory.PickupDirectoryLocation
                        End If
                        client.Send(message)
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
