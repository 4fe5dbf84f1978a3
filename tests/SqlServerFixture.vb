Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server stand-in (stubs/sqlserver, built with the solution) on a free port of
''' 127.0.0.1 with its own data folder, and stops it after the tests.
''' </summary>
Public Class SqlServerFixture
    Implements IDisposable

    Public ReadOnly ConnectionString As String
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly _server As Process

    Public Sub New()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Dim root = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(root, "all.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim standin = Path.Combine(root, "stubs", "sqlserver", "bin", "Debug", "net10.0", "sqlserver-standin.dll")
        _server = Process.Start(New ProcessStartInfo("dotnet", $"""{standin}"" --port {port} --user sa --password secret --data ""{DataFolder}""") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim first = _server.StandardOutput.ReadLine()
        If first Is Nothing OrElse Not first.StartsWith("listening") Then Throw New InvalidOperationException("the SQL Server stand-in did not start: " & standin)
        ConnectionString = $"Server=127.0.0.1,{port};Database=master;User Id=sa;Password=secret;"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not _server.HasExited Then _server.Kill()
        _server.WaitForExit()
    End Sub

    ''' <summary>
    ''' Closes the message boxes that the code under test opens on its error paths, so that a
    ''' test does not wait on them; returns their texts.
    ''' </summary>
    Public Shared Function DismissMessageBoxes() As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler timer.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                       texts.Add(String.Join(" ", box.Controls.Cast(Of Control)().Select(Function(c) c.Text)) & box.Text)
                                       box.Close()
                                   Next
                               End Sub
        Return texts
    End Function
End Class

<CollectionDefinition("sqlserver")>
Public Class SqlServerCollection
    Implements ICollectionFixture(Of SqlServerFixture)
End Class
