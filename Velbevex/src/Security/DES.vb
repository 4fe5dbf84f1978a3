Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Namespace security
Public Class DesCipher
    ''' <summary>
    ''' Default key used by Encode and Decode when no deskey is given. Only its first 8 characters
    ''' matter.
    ''' </summary>
    Public Shared _KEY As String = "YOUR_KEY"
    ''' <summary>
    ''' The IV is used as raw UTF-8 bytes with no padding, so this string must encode to exactly 8
    ''' bytes for DES to accept it.
    ''' </summary>
    Public Shared _IV As String = "YOUR_IV_"
    Public Shared Function Encode(ByVal data As String, Optional ByVal deskey As String = "") As String
        If String.IsNullOrWhiteSpace(deskey) Then
            deskey = _KEY
        End If
        ' Cuts the key to 8 characters and then forces the byte array to exactly 8 bytes. For
        ' example, "abc" gives 3 bytes padded with five zero bytes, and 8 two-byte characters give
        ' 16 bytes cut to the first 8.
        If deskey.Length > 8 Then
            deskey = deskey.Substring(0, 8)
        End If
        Dim key() As Byte = Encoding.UTF8.GetBytes(deskey)
        ReDim Preserve key(7)
        Dim vector() As Byte = Encoding.UTF8.GetBytes(_IV)
        Dim desProvider As New DESCryptoServiceProvider

        Dim ms As New MemoryStream()

        Dim cs As New CryptoStream(ms, desProvider.CreateEncryptor(key, vector), CryptoStreamMode.Write)
        Dim sw As New StreamWriter(cs)
        sw.Write(data)
        ' The writer must flush into the CryptoStream before FlushFinalBlock, or text still held
        ' in the writer's buffer would miss the padded final block.
        sw.Flush()
        cs.FlushFinalBlock()
        sw.Flush()

        ' GetBuffer can be longer than the data written, so only ms.Length bytes are encoded.
        Return Convert.ToBase64String(ms.GetBuffer(), 0, CInt(ms.Length))
    End Function
    Public Shared Function Decode(ByVal data As String, Optional ByVal deskey As String = "") As String
        Dim key() As Byte
        If String.IsNullOrWhiteSpace(deskey) Then
            deskey = _KEY
        End If
        If deskey.Length > 8 Then
            deskey = deskey.Substring(0, 8)
        End If
        ' A blank input returns "", while undecodable Base64 returns Nothing.
        If String.IsNullOrWhiteSpace(data) Then
            Return ""
        End If
        key = Encoding.UTF8.GetBytes(deskey)
        ReDim Preserve key(7)


        Dim vector() As Byte = Encoding.UTF8.GetBytes(_IV)
        Dim temp() As Byte

        Try
            ' Maps _%_ back to / and -%- back to # before Base64 decoding. Encode itself emits
            ' plain Base64.
            data = data.Replace("_%_", "/")
            data = data.Replace("-%-", "#")
            temp = Convert.FromBase64String(data)
        Catch
            Return Nothing
        End Try

        Dim desProvider As New DESCryptoServiceProvider
        Dim ms As New MemoryStream(temp)

        ' With a wrong key or IV, the failure usually shows up as an exception from ReadToEnd, not
        ' as Nothing.
        Dim cs As New CryptoStream(ms, desProvider.CreateDecryptor(key, vector), CryptoStreamMode.Read)

        Dim sr As New StreamReader(cs)
        Return sr.ReadToEnd()
    End Function


End Class
End Namespace
