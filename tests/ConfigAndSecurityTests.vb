Imports System.Security.Cryptography
Imports Velbevex
Imports Velbevex.Config
Imports Velbevex.security

Public Class ConfigAndSecurityTests
    ''' <summary>
    ''' Builds a random name in the temp folder and checks that it is absent, so the Xml_Config
    ''' constructor is what creates the file.
    ''' </summary>
    Private Shared Function NewConfigFile() As String
        Dim file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xml")
        Assert.False(IO.File.Exists(file))
        Return file
    End Function

    <Fact>
    Public Sub XmlConfigCreatesItsFileAndReadsWhatItWrites()
        Dim file = NewConfigFile()
        Dim config As New Xml_Config(file)
        ' A freshly created file holds an element named root.
        Assert.Equal("root", Xml.Linq.XDocument.Load(file).Root.Name.LocalName)
        config.Write("server/main/name", "db01")
        config.Write_Attribute("server/main", "port", "1433")
        ' Writing the same attribute again replaces its value, so the reread below sees 1434.
        config.Write_Attribute("server/main", "port", "1434")
        ' A second instance over the same file shows that the writes were saved to disk, not only
        ' held in memory.
        Dim again As New Xml_Config(file)
        Assert.Equal("db01", again.Read("server/main/name"))
        Assert.Equal("1434", again.Read_Attribute("server/main", "port"))
        ' A missing element and a missing attribute each return the default that is passed in.
        Assert.Equal("none", again.Read("server/backup/name", "none"))
        Assert.Equal("none", again.Read_Attribute("server/main", "user", "none"))
    End Sub

    <Fact>
    Public Sub ConnectionStringIsStoredEncodedAndBasisReadsTheDefaultOne()
        Dim file = NewConfigFile()
        Dim config As New Xml_Config(file)
        config("reports") = "Server=.;Database=reports;"
        ' The raw file must not contain the plain connection text; the indexer stores it encoded
        ' and decodes it on read.
        Assert.DoesNotContain("reports;", IO.File.ReadAllText(file))
        Dim reread As New Xml_Config(file)
        Assert.Equal("Server=.;Database=reports;", reread("reports"))

        ' An empty path is expected to reach the same file that basis reads, so the value written
        ' under "default" comes back through BasisConnectionString.
        Dim startupConfig As New Xml_Config("")
        startupConfig("default") = "Server=.;Database=master;"
        Assert.Equal("Server=.;Database=master;", BasisConnectionString())
    End Sub

    ''' <summary>
    ''' basis reads config.xml when the runtime first touches it, which may be as soon as the
    ''' calling method is compiled; a method of its own keeps that after the write above.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Private Shared Function BasisConnectionString() As String
        Return basis.sqlconnectionstring
    End Function

    <Fact>
    Public Sub DesUsesTheFirstEightCharactersOfTheKey()
        ' Keys that share their first eight characters decode each other's output, so characters
        ' past the eighth are ignored.
        Dim encoded = DesCipher.Encode("Server=.;", "abcdefgh-first")
        Assert.NotEqual("Server=.;", encoded)
        Assert.Equal("Server=.;", DesCipher.Decode(encoded, "abcdefgh-second"))
        ' The overloads that take no key pair with each other.
        Assert.Equal("Server=.;", DesCipher.Decode(DesCipher.Encode("Server=.;")))
        ' A key shorter than eight characters and a key made of non-ASCII characters must each
        ' still round trip.
        For Each key In {"short", "密钥密钥密钥密钥"}
            Assert.Equal("Server=.;", DesCipher.Decode(DesCipher.Encode("Server=.;", key), key))
        Next
    End Sub

    <Fact>
    Public Sub DesDecodeOfBadInput()
        ' Empty input comes back empty and text that is not Base64 gives Nothing, while a wrong
        ' key surfaces as a CryptographicException.
        Assert.Equal("", DesCipher.Decode("", "abcdefgh"))
        Assert.Null(DesCipher.Decode("not base64!", "abcdefgh"))
        Assert.ThrowsAny(Of CryptographicException)(Function() DesCipher.Decode(DesCipher.Encode("Server=.;", "abcdefgh"), "hgfedcba"))
    End Sub

    <Fact>
    Public Sub Md5Digests()
        Assert.Equal("900150983cd24fb0d6963f7d28e17f72", security.MD5.GetMd5("abc"))
        ' Length 16 gives the middle of the 32-digit digest, characters 9 through 24 of the value
        ' above.
        Assert.Equal("3cd24fb0d6963f7d", security.MD5.GetMd5("abc", 16))
        ' GetMd52 yields a different, upper-case digest for the same input.
        Assert.Equal("63F0DD432024A1D11058ECA6F3D33384", security.MD5.GetMd52("abc"))
        Dim file = Path.GetTempFileName()
        IO.File.WriteAllText(file, "abc")
        ' WriteAllText writes "abc" with no byte-order mark, so the file hash equals the string
        ' digest in upper case.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", security.MD5.GetFileHash(file))
    End Sub

    <Fact>
    Public Sub RsaSignatureVerifiesOnlyTheSignedContent()
        ' keys(0) is used to sign and keys(1) to verify.
        Dim keys = Security.RSA.GetRsaKey(1024)
        Dim signature = Security.RSA.GetSignHash(keys(0), "paid 100")
        Assert.True(Security.RSA.verifydata(keys(1), "paid 100", signature))
        ' The signature is checked against the content, so changing the amount makes verification
        ' fail.
        Assert.False(Security.RSA.verifydata(keys(1), "paid 900", signature))
    End Sub
End Class

''' <summary>
''' Public fields and the Serializable mark are what the four formats below carry through a round
''' trip.
''' </summary>
<Serializable>
Public Class Sample
    Public Name As String
    Public Count As Integer
End Class

Public Class SerializationTests
    <Fact>
    Public Sub EachFormatRoundTrips()
        Dim sample As New Sample With {.Name = "pen", .Count = 3}
        ' Each pair serializes and deserializes with the same format; the Jsion, Xml and Data
        ' reads are told the target type, while the binary read is not.
        Dim results = {
            CType(Serialization.Serialization.JsionDeSerialization(Serialization.Serialization.JsionSerialization(sample), GetType(Sample)), Sample),
            CType(Serialization.Serialization.BinaryDeSerialization(Serialization.Serialization.BinarySerialization(sample)), Sample),
            CType(Serialization.Serialization.XmlDeSerialization(Serialization.Serialization.XmlSerialization(sample), GetType(Sample)), Sample),
            CType(Serialization.Serialization.DataDeSerialization(Serialization.Serialization.DataSerialization(sample), GetType(Sample)), Sample)}
        ' Every format must restore both fields.
        For Each result In results
            Assert.Equal("pen", result.Name)
            Assert.Equal(3, result.Count)
        Next
    End Sub
End Class
