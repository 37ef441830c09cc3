' Stand-in for the maker's ZalriliaWeb.Librairies library (no registry serves it): the
' request's manager (settings from Web.config, encrypted link parameters, page script) and
' the PDF form filling, handed on to iTextSharp.LGPLv2.Core.
Imports System.Configuration
Imports System.IO
Imports System.Text
Imports System.Web
Imports iTextSharp.text.pdf

Namespace ZalriliaWeb.Librairies.Managers
    Public Class Theme
        Public Property Name As String
        Public Property PathImages As String
    End Class

    Public Class ManagerCurrent
        Public Const CLE_CRYPTAGE As String = "DrataVik.Prospect.Lien"

        Public Property Themes As Theme
        Public Property StringConnection As String
        Public Property RessourcePath As String
        Public Property Script As New StringBuilder
        Public Property Params As New Dictionary(Of String, String)

        ''' <summary>Settings come from Web.config; isService is kept for the callers' signature.</summary>
        Public Sub New(request As HttpRequest, isService As Boolean)
            Dim name = ConfigurationManager.AppSettings("Theme")
            Themes = New Theme With {.Name = name, .PathImages = "../App_Themes/" & name & "/Images/"}
            StringConnection = ConfigurationManager.ConnectionStrings("Prospect").ConnectionString
            RessourcePath = Path.Combine(request.PhysicalApplicationPath, ConfigurationManager.AppSettings("RessourcePath"))
        End Sub

        ''' <summary>With urlSafe, the text is URL-safe Base64 ("-", "_", no padding): a URL and
        ''' a form field carry it unchanged.</summary>
        Public Function EncryptUrlParams(params As String, urlSafe As Boolean) As String
            Dim text = New Fw5_Sys.Cryptography(CLE_CRYPTAGE).Encrypt(params)
            If urlSafe Then text = text.TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            Return text
        End Function

        ''' <summary>Reads either Base64 form; with urlDecode the text is URL-decoded first.
        ''' Keys with empty values are kept.</summary>
        Public Function DecryptUrlParams(value As String, urlDecode As Boolean) As Dictionary(Of String, String)
            If urlDecode Then value = HttpUtility.UrlDecode(value)
            value = value.Replace("-"c, "+"c).Replace("_"c, "/"c)
            value = value.PadRight(value.Length + (4 - value.Length Mod 4) Mod 4, "="c)
            Dim result As New Dictionary(Of String, String)
            For Each pair In New Fw5_Sys.Cryptography(CLE_CRYPTAGE).Decrypt(value).Split("&"c)
                If pair = "" Then Continue For
                Dim i = pair.IndexOf("="c)
                If i < 0 Then result(pair) = "" Else result(pair.Substring(0, i)) = pair.Substring(i + 1)
            Next
            Return result
        End Function
    End Class
End Namespace

Namespace ZalriliaWeb.Librairies.Pdf
    ''' <summary>Fills the template's form fields named by Params; LockFields flattens them.</summary>
    Public Class PdfManager
        Implements IDisposable

        Public Property Params As New Dictionary(Of String, String)
        Public Property FullTemplateName As String
        Public Property LockFields As Boolean
        Public Property PdfStreamDatas As Byte()

        Public Sub Merge()
            Dim reader As New PdfReader(FullTemplateName)
            Using output As New MemoryStream
                Dim stamper As New PdfStamper(reader, output)
                For Each item In Params
                    stamper.AcroFields.SetField(item.Key, item.Value)
                Next
                stamper.FormFlattening = LockFields
                stamper.Close()
                reader.Close()
                PdfStreamDatas = output.ToArray()
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
