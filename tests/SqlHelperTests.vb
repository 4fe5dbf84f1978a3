Imports lh_SqlServerSelect.lh.data

<Collection("sqlserver")>
Public Class SqlHelperTests
    Private ReadOnly _server As SqlServerFixture
    Private ReadOnly _helper As SqlHelper

    Public Sub New(server As SqlServerFixture)
        _server = server
        _helper = New SqlHelper(server.ConnectionString)
    End Sub

    <Fact>
    Public Sub ConnectionCheckTellsTheRightPasswordFromAWrongOne()
        Assert.True(_helper.isDatabaseConnection())
        Assert.False(New SqlHelper(_server.ConnectionString.Replace("secret", "wrong")).isDatabaseConnection())
    End Sub

    <Fact>
    Public Sub InsertUpdateReadAndWriteBackThroughTheAdapter()
        _helper.sqlcmd("create table people(id INT IDENTITY(1,1) PRIMARY KEY, name nvarchar(50), age int)")
        Assert.True(_helper.insert("people", {"name", "age"}, {"Ann", "30"}))
        Assert.True(_helper.insert("people", {"name", "age"}, {"Bob", "40"}))
        Assert.True(_helper.update("people", New Dictionary(Of String, String) From {{"age", "31"}}, "where name='Ann'"))

        Dim table = _helper.Get_Table_Apd("select * from people order by id")
        Assert.Equal({"Ann", "Bob"}, table.Rows.Cast(Of DataRow).Select(Function(r) r("name")))
        Assert.Equal({31, 40}, table.Rows.Cast(Of DataRow).Select(Function(r) r("age")))
        Assert.Equal("none", _helper.sqlcmd_Scalar("select max(name) from people where age > 100", "none"))
        Using reader = _helper.getred("select count(*) from people")
            Assert.True(reader.Read())
            Assert.Equal(2, reader.GetInt32(0))
        End Using

        table.Rows(0)("name") = "Anna"
        Assert.Equal(1, _helper.update_table_apd("select * from people", table))
        Assert.Equal("Anna", _helper.sqlcmd_Scalar("select name from people where id = 1"))
    End Sub

    <Fact>
    Public Sub BackupRestoreDetachAndAttach()
        _helper.sqlcmd("create database shop")
        Assert.True(_helper.isDatabaseExists("shop"))
        Assert.False(_helper.isDatabaseExists("nothere"))
        _helper.sqlcmd("create table goods(id int)", "shop")
        _helper.sqlcmd("insert into goods values(7)", "shop")

        Dim backup = Path.Combine(_server.DataFolder, "shop.bak")
        Assert.True(_helper.Database_备份("shop", backup))
        Assert.True(_helper.Database_还原(backup, "shop_copy"))
        Assert.Equal("7", New SqlHelper(_server.ConnectionString.Replace("master", "shop_copy")).sqlcmd_Scalar("select id from goods"))

        Dim file = CStr(_helper.Get_Table_Apd("select filename from master.dbo.sysdatabases where name='shop'").Rows(0)(0))
        Assert.True(_helper.Database_分离("shop"))
        Assert.False(_helper.isDatabaseExists("shop"))
        Assert.True(IO.File.Exists(file))
        Assert.True(_helper.Database_附加("shop_again", file))
        Assert.Equal("7", New SqlHelper(_server.ConnectionString.Replace("master", "shop_again")).sqlcmd_Scalar("select id from goods"))
    End Sub
End Class

<Collection("sqlserver")>
Public Class SqlserverDialogConnectionTests
    Private ReadOnly _server As SqlServerFixture

    Public Sub New(server As SqlServerFixture)
        _server = server
    End Sub

    Private Function Test(password As String) As String
        Using dialog = DialogTests.DialogBehindItsCheck()
            dialog.TextBox_服务器地址.Text = _server.ConnectionString.Split(";"c)(0).Substring("Server=".Length)
            dialog.TextBox_服务器账号.Text = "sa"
            dialog.TextBox_服务器密码.Text = password
            dialog.Button4.PerformClick()
            Dim waited = Stopwatch.StartNew()
            Do Until (dialog.Button4.Enabled AndAlso Not dialog.Label_server_info.Text.StartsWith("正在检测")) OrElse waited.Elapsed.TotalSeconds > 30
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Return dialog.Label_server_info.Text
        End Using
    End Function

    <Fact>
    Public Sub ConnectionTestShowsSuccessAndFailure()
        Assert.StartsWith("服务器连接成功!", Test("secret"))
        Assert.StartsWith("服务器连接失败!", Test("wrong"))
    End Sub
End Class
