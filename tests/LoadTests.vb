Public Class LoadTests
    <Fact>
    Public Sub DesCipherRoundTrip()
        Dim encoded = Velbevex.security.DesCipher.Encode("Server=.;", "longer than eight")
        Assert.NotEqual("Server=.;", encoded)
        Assert.Equal("Server=.;", Velbevex.security.DesCipher.Decode(encoded, "longer than eight"))
    End Sub

    <Fact>
    Public Sub XmlConfigWritesAndReadsAgain()
        Dim file = Path.GetTempFileName()
        IO.File.Delete(file)
        Dim config As New Velbevex.Config.Xml_Config(file)
        config.Write("a/b", "value")
        Assert.Equal("value", New Velbevex.Config.Xml_Config(file).Read("a/b"))
    End Sub
End Class
