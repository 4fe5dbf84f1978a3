Imports System
Imports System.Text
Imports System.Security.Cryptography


Namespace Security
Public Class RSA

    ''' <summary>
    ''' Returns a pair: element 0 is the private-key XML and element 1 is the public-key XML. jiami
    ''' is the key size in bits.
    ''' </summary>
    Public Shared Function GetRsaKey(Optional ByVal jiami As Integer = 2048) As String()
        Dim rsaProvider As New RSACryptoServiceProvider(jiami)
        Return New String() {rsaProvider.ToXmlString(True), rsaProvider.ToXmlString(False)}
    End Function
    Public Shared Function GetSignHash(ByVal key As String, ByVal content As String) As String
        ' 生成签名
        Dim myRSA = New RSACryptoServiceProvider()
        ' Signing needs XML that includes the private parameters, such as element 0 from
        ' GetRsaKey.
        myRSA.FromXmlString(key)
        Dim byteSign = myRSA.SignData(Encoding.UTF8.GetBytes(content), New MD5CryptoServiceProvider())
        Return Convert.ToBase64String(byteSign)
    End Function

    Public Shared Function verifydata(ByVal key As String, ByVal content As String, ByVal hash As String) As Boolean
        ' 验证签名
        Dim myRSA = New RSACryptoServiceProvider()
        myRSA.FromXmlString(key)
        ' A public-only key is enough here. hash must be the Base64 signature from GetSignHash,
        ' and malformed Base64 throws rather than returning False.
        Return myRSA.VerifyData(System.Text.Encoding.UTF8.GetBytes(content), New MD5CryptoServiceProvider(), Convert.FromBase64String(hash))
    End Function


End Class
End Namespace
