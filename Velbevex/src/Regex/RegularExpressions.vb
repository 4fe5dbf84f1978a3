Imports System.Text.RegularExpressions
Namespace Regex
Public Class RegularExpressions
    ''' <summary>
    ''' Returns the first match's text, or "" when nothing matches; dv comes back only when an
    ''' exception is thrown, such as for an invalid pattern or a Nothing input.
    ''' </summary>
    Public Shared Function get_content(ByVal ls_context As String, ByVal regexstring As String, Optional ByVal dv As String = "") As String
        Try
            Dim reg As New System.Text.RegularExpressions.Regex(regexstring)
            Return reg.Match(ls_context).Value
        Catch ex As Exception
            Return dv
        End Try
    End Function
End Class
End Namespace
