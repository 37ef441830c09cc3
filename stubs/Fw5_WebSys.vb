' Stand-in for the maker's Fw5_WebSys library (no registry serves it): validation result
' with its messages, read by the page script DI.error.read.
Imports System.Text
Imports System.Web

Namespace Fw5_WebSys.Validation
    Public Class Validate
        Public Property [Is] As Boolean
        Public Property Messages As New List(Of Message)

        ''' <summary>The messages as a JavaScript array literal of {FieldName, Description}.</summary>
        Public Function ReadMessages() As String
            Return "[" & String.Join(",", Messages.Select(Function(m) "{FieldName:" & HttpUtility.JavaScriptStringEncode(m.FieldName, True) &
                                                                   ",Description:" & HttpUtility.JavaScriptStringEncode(m.Description, True) & "}")) & "]"
        End Function

        Public Class Message
            Public Property FieldName As String
            Public Property Description As String
        End Class
    End Class
End Namespace
