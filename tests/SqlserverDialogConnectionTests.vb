Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection

<Collection("sqlserver")>
Public Class SqlserverDialogConnectionTests
    Private ReadOnly _server As SqlServerFixture

    Public Sub New(server As SqlServerFixture)
        _server = server
    End Sub

    ''' <summary>
    ''' Fills in the dialog's address, account and password, clicks Button4 to start the connection
    ''' test, then pumps messages until Button4 is enabled again and the label no longer begins with
    ''' "正在检测", and returns that label text.
    ''' </summary>
    Private Function Test(password As String) As String
        Using dialog = DialogTests.DialogBehindItsCheck()
            dialog.TextBox_服务器地址.Text = _server.ConnectionString.Split(";"c)(0).Substring("Server=".Length)
            dialog.TextBox_服务器账号.Text = "sa"
            dialog.TextBox_服务器密码.Text = password
            dialog.Button4.PerformClick()
            DialogTests.PumpMessagesUntil(Function() dialog.Button4.Enabled AndAlso Not dialog.Label_server_info.Text.StartsWith("正在检测"))
            Return dialog.Label_server_info.Text
        End Using
    End Function

    <Fact>
    Public Sub ConnectionTestShowsSuccessAndFailure()
        Assert.StartsWith("服务器连接成功!", Test("secret"))
        Assert.StartsWith("服务器连接失败!", Test("wrong"))
    End Sub

    <Fact>
    Public Sub ClosingTheDialogStopsAWaitingConnectionTest()
        ' A listener that accepts and never answers keeps the connection test waiting.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Using dialog = DialogTests.DialogBehindItsCheck()
            dialog.TextBox_服务器地址.Text = "127.0.0.1," & CType(silent.LocalEndpoint, IPEndPoint).Port
            dialog.Button4.PerformClick()
            ' Pending turns true once the dialog's connection attempt reaches the listener, so the
            ' test thread is already waiting when its field is read.
            DialogTests.PumpMessagesUntil(Function() silent.Pending())
            Dim connectionTest = CType(GetType(lh_SqlServerSelect.SelectSqlserverDialog).GetField("ConnectionTestThread", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog), Threading.Thread)
            dialog.Close()
            ' A test left running invokes on the closed dialog when its wait ends, and that
            ' exception ends the program.
            Assert.True(connectionTest.Join(5000))
        End Using
        ' The listener is stopped only after the join, so the test thread is still waiting on an
        ' unanswered connection when the dialog closes.
        silent.Stop()
    End Sub
End Class
