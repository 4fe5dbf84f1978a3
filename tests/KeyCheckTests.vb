''' <summary>
''' The key checks stay in force: a caller without the product's key is ended at once. Each call
''' runs in a process of its own (Mono's C# shell), since the check kills the process.
''' </summary>
Public Class KeyCheckTests
    Private Shared Function RunAsUnsignedCaller(reference As String, code As String) As Integer
        Dim start As New ProcessStartInfo("csharp", $"-r:{reference} -r:System.Windows.Forms -e '{code} System.Console.WriteLine(""passed"");'") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Using child = Process.Start(start)
            Assert.DoesNotContain("passed", child.StandardOutput.ReadToEnd())
            child.WaitForExit()
            Return child.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub AccountSetListAndServerDialogEndAnUnsignedCaller()
        Assert.Equal(137, RunAsUnsignedCaller("./Velbevex.dll", "Velbevex.basis.Getzhangtaolist(null);"))
        Assert.Equal(137, RunAsUnsignedCaller("./lhSqlServerSelect.dll", "new lh_SqlServerSelect.SelectSqlserverDialog();"))
    End Sub
End Class
