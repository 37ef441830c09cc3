' Stand-in for the maker's Fw5_Sys library (no registry serves it): SQL formatting helpers,
' symmetric encryption and file descriptors, with only the members the site calls.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Fw5_Sys.Defaut
    Public NotInheritable Class Formatage
        ''' <summary>"O", "1", "true" (any case) read as True; anything else as False.</summary>
        Public Shared Function BooleanFromSql(value As String) As Boolean
            If value Is Nothing Then Return False
            Select Case value.Trim.ToUpperInvariant
                Case "O", "1", "TRUE", "-1" : Return True
                Case Else : Return False
            End Select
        End Function

        Public Shared Function BooleanToSql(value As Boolean) As String
            Return If(value, "1", "0")
        End Function

        ''' <summary>yyyymmdd to dd/MM/yyyy; with withTime the time 00:00 follows.</summary>
        Public Shared Function DateFromSql(value As Integer, withTime As Boolean) As String
            Dim d As Date
            If Not Date.TryParseExact(value.ToString("00000000"), "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return ""
            Return d.ToString(If(withTime, "dd/MM/yyyy HH:mm", "dd/MM/yyyy"), CultureInfo.InvariantCulture)
        End Function

        Public Shared Function DateToSql(value As Date) As Integer
            Return value.Year * 10000 + value.Month * 100 + value.Day
        End Function
    End Class
End Namespace

Namespace Fw5_Sys
    ''' <summary>AES-256 (key from SHA-256 of the key text), random IV before the cipher, Base64 text.</summary>
    Public Class Cryptography
        Private ReadOnly mKey As Byte()

        Public Sub New(key As String)
            Using sha As SHA256 = SHA256.Create()
                mKey = sha.ComputeHash(Encoding.UTF8.GetBytes(key))
            End Using
        End Sub

        Public Function Encrypt(text As String) As String
            Using aes As Aes = Aes.Create()
                aes.Key = mKey
                aes.GenerateIV()
                Using enc = aes.CreateEncryptor()
                    Dim plain = Encoding.UTF8.GetBytes(If(text, ""))
                    Dim cipher = enc.TransformFinalBlock(plain, 0, plain.Length)
                    Return Convert.ToBase64String(aes.IV.Concat(cipher).ToArray())
                End Using
            End Using
        End Function

        ''' <summary>Nothing or "" gives "".</summary>
        Public Function Decrypt(text As String) As String
            If String.IsNullOrEmpty(text) Then Return ""
            Dim data = Convert.FromBase64String(text)
            Using aes As Aes = Aes.Create()
                aes.Key = mKey
                aes.IV = data.Take(16).ToArray()
                Using dec = aes.CreateDecryptor()
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(data, 16, data.Length - 16))
                End Using
            End Using
        End Function
    End Class
End Namespace

Namespace Fw5_Sys.Files
    Public Class FileManager
        Public Enum EFolderEnvironnement
            Physique
            ApplicationRoot
        End Enum
    End Class

    Public Class FileDes
        Public Property FileName As String
        Public Property FileNamePhy As String
    End Class
End Namespace
