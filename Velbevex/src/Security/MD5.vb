Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace security
Public Class MD5
    ''' <summary>
    ''' Hashes the ASCII bytes of content, so any non-ASCII character is hashed as '?'. A cortysize
    ''' of 16 returns a 16-character result, and any other value gives the full 32.
    ''' </summary>
    Public Shared Function GetMd5(ByVal content As String, Optional ByVal cortysize As Integer = 32) As String
        Dim ByHash() As Byte
        Dim md5Template As HashAlgorithm
        Dim Ascii As New ASCIIEncoding
        Dim code As Integer
        ByHash = Ascii.GetBytes(content)
        md5Template = CType(CryptoConfig.CreateFromName("MD5"), HashAlgorithm)
        ByHash = md5Template.ComputeHash(ByHash)
        GetMd5 = ""
        Select Case cortysize
            Case 16
                ' Hex digits of bytes 4 to 11 are the middle of the 32-character form, that is,
                ' characters 9 to 24.
                For code = 4 To 11
                    ' Hex drops leading zeros and writes uppercase, so byte 10 becomes "A", then
                    ' "0a".
                    GetMd5 &= Hex(ByHash(code)).PadLeft(2, "0"c).ToLower
                Next
            Case 32
                For code = 0 To 15
                    GetMd5 &= Hex(ByHash(code)).PadLeft(2, "0"c).ToLower
                Next
            Case Else
                For code = 0 To 15
                    GetMd5 &= Hex(ByHash(code)).PadLeft(2, "0"c).ToLower
                Next
        End Select
    End Function
    Public Shared Function GetMd52(ByVal argInput As String) As String
        Dim key As String = "YOUR_SECRET_SALT"
        Using md5hash As New MD5CryptoServiceProvider()
            ' Concatenates the uppercase hex hash of the input with that of the salt (64
            ' characters), then hashes that string again. Encoding.Default depends on the machine,
            ' so non-ASCII input can hash differently on other systems.
            Dim MD5value As String = BitConverter.ToString(md5hash.ComputeHash(Encoding.Default.GetBytes(argInput))).Replace("-", "") + BitConverter.ToString(md5hash.ComputeHash(Encoding.Default.GetBytes(key))).Replace("-", "")
            Return BitConverter.ToString(md5hash.ComputeHash(Encoding.Default.GetBytes(MD5value))).Replace("-", "")
        End Using
    End Function
    Public Shared Function GetFileHash(ByVal argFilePath As String) As String
        Using hash As New MD5CryptoServiceProvider()
            ' FileShare.Read lets other readers open the file while it is hashed, but not writers.
            ' The result is uppercase hex without dashes.
            Using Stream As New FileStream(argFilePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                Return BitConverter.ToString(hash.ComputeHash(Stream)).Replace("-", "")
            End Using
        End Using
    End Function
End Class
End Namespace
