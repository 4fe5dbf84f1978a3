Imports System.Data.SqlClient
Imports Velbevex.data
Imports Velbevex.data.page

''' <summary>
''' Tests in the "sqlserver" collection share one fixture instance, which is passed to the
''' constructor, and they do not run in parallel with each other.
''' </summary>
<Collection("sqlserver")>
Public Class DataSqlTests
    Private ReadOnly _server As SqlServerFixture

    Public Sub New(server As SqlServerFixture)
        _server = server
    End Sub

    ''' <summary>
    ''' Returns a pool-of-one client for the named database, creating the database through master
    ''' first when it is missing; the name is swapped in by replacing "master" in the fixture's
    ''' connection string.
    ''' </summary>
    Private Function Database(name As String) As sql
        Dim master = PoolOfOne(_server.ConnectionString)
        If Not master.isDatabaseExists(name) Then Assert.True(master.CreateDataBase(name))
        Return PoolOfOne(_server.ConnectionString.Replace("master", name))
    End Function

    ''' <summary>
    ''' Its own pool of one connection: a call that leaves a connection open makes the next call
    ''' wait five seconds for it and fail.
    ''' </summary>
    Private Shared Function PoolOfOne(connectionString As String) As sql
        ' The options are appended directly, so connectionString must already end in a semicolon.
        Return New sql(connectionString) With {.default_connectionstring = connectionString & "Max Pool Size=1;Connect Timeout=5"}
    End Function

    ''' <summary>
    ''' Collects one column from every row, in row order, as boxed values for array comparisons.
    ''' </summary>
    Private Shared Function Column(table As DataTable, name As String) As Object()
        Return table.Rows.Cast(Of DataRow).Select(Function(r) r(name)).ToArray()
    End Function

    <Fact>
    Public Sub CreatesListsAndDeletesDatabasesTablesAndColumns()
        Dim master = PoolOfOne(_server.ConnectionString)
        Dim data = Database("catalog_db")
        Assert.Contains("catalog_db", master.GetDataBaseName())
        ' The second argument to sqlcmd below picks the database a statement runs in, so this
        ' client bound to catalog_db still creates its table in master.
        Dim named As New sql(_server.ConnectionString.Replace("master", "catalog_db"), "catalog_db")
        named.sqlcmd("create table named_in_master(id int)", "master")
        Assert.True(master.IsTableExists("named_in_master"))
        master.DeleteTable("named_in_master")
        ' CreateTable starts the table with an ID column, which GetColumnName lists first.
        Assert.True(data.CreateTable("things"))
        Assert.True(data.IsTableExists("things"))
        ' A table that does not exist answers False.
        Assert.False(data.IsTableExists("nothings"))
        For Each type In {SqlDbType.NVarChar, SqlDbType.Int, SqlDbType.Float, SqlDbType.DateTime}
            Assert.True(data.CreateColumn("things", "c_" & type.ToString(), type))
        Next
        ' Columns come back in creation order.
        Assert.Equal({"ID", "c_NVarChar", "c_Int", "c_Float", "c_DateTime"}, data.GetColumnName("things"))
        Assert.True(data.DeleteColumn("things", "c_Int"))
        ' A missing table makes DeleteColumn answer False rather than throw.
        Assert.False(data.DeleteColumn("nothings", "c_Int"))
        Assert.False(data.IsColumnExists("things", "c_Int"))
        Assert.True(data.IsColumnExists("things", "c_Float"))
        Assert.True(data.DeleteTable("things"))
        Assert.False(data.IsTableExists("things"))
        Assert.True(master.DeleteDataBase("catalog_db"))
        ' Once dropped, catalog_db no longer appears in the name list.
        Assert.DoesNotContain("catalog_db", master.GetDataBaseName())
    End Sub

    <Fact>
    Public Sub BackupRestoreDetachAndAttach()
        ' Backup and restore run against master itself, using the default pool.
        Dim master As New sql(_server.ConnectionString)
        Dim shop = Database("shop")
        shop.ExecuteNonQuery("create table goods(id int)")
        shop.ExecuteNonQuery("insert into goods values(7)")
        ' Opens a fresh client for the given database and reads the single id, to show that the
        ' data survived.
        Dim goods = Function(name As String) New sql(_server.ConnectionString.Replace("master", name)).ExecuteScalar("select id from goods")

        ' The backup is written into the fixture's data folder.
        Dim backup = Path.Combine(_server.DataFolder, "shop.bak")
        Assert.True(master.Database_Backup("shop", backup))
        Assert.True(master.Database_Backup_Restore(backup, "shop_copy"))
        Assert.Equal(7, goods("shop_copy"))
        ' Restoring with the logical name shop and a target folder, which needs its trailing
        ' separator, puts the data file at that folder plus the new name plus ".mdf".
        Assert.True(master.Database_Backup_Restore(backup, "shop_moved", "shop", _server.DataFolder & Path.DirectorySeparatorChar))
        Assert.Equal(Path.Combine(_server.DataFolder, "shop_moved.mdf"), master.GetDataBaseFilePath("shop_moved"))
        ' A missing backup file makes the restore return False.
        Assert.False(master.Database_Backup_Restore(backup & ".missing", "shop_lost"))

        ' The file path is taken before detaching, because afterwards the database is gone from
        ' the server.
        Dim file = master.GetDataBaseFilePath("shop")
        ' Detaching drops the database but leaves its file on disk, which is then attached under a
        ' new name with its row intact.
        Assert.True(master.Database_separation("shop"))
        Assert.False(master.isDatabaseExists("shop"))
        Assert.True(IO.File.Exists(file))
        Assert.True(master.Database_additional("shop_again", file))
        Assert.Equal(7, goods("shop_again"))
    End Sub

    <Fact>
    Public Sub InsertUpdateReadAndProcedure()
        Dim data = Database("rows_db")
        data.ExecuteNonQuery("create table items(id INT IDENTITY(1,1) PRIMARY KEY, name nvarchar(50), qty int)")
        ' Column names and values are parallel arrays; values are passed as text, so "3" lands in
        ' an int column.
        Assert.True(data.insert("items", {"name", "qty"}, {"pen", "3"}))
        ' The condition is passed as a clause that includes its own where.
        Assert.True(data.update("items", New Dictionary(Of String, String) From {{"qty", "5"}}, "where name='pen'"))
        data.ExecuteNonQuery("create procedure add_item @name nvarchar(50), @qty int as insert into items(name, qty) values(@name, @qty)")
        ' The procedure's insert affects one row, and that count is what is returned.
        Assert.Equal(1, data.ExecuteProcedure("add_item", {New SqlParameter("@name", "ink"), New SqlParameter("@qty", 7)}))
        ' Each reader is closed at once, because with a single pooled connection an open reader
        ' would block the calls that follow.
        data.getred("select name from items").Close()
        data.Read("select name from items").Close()
        Dim table = data.ReadTable("select name, qty from items order by id")
        Assert.Equal({"pen", "ink"}, Column(table, "name"))
        ' qty holds 5 after the update and 7 from the procedure.
        Assert.Equal({5, 7}, Column(table, "qty"))
        Assert.Equal(2, data.ExecuteScalar("select count(*) from items"))
        Assert.True(data.IsDataExists("select * from items where qty > 6"))
    End Sub

    <Fact>
    Public Sub MultiStatementTransactionRollsBackWhenOneFails()
        Dim data = Database("tx_db")
        data.ExecuteNonQuery("create table log(id int)")
        ' The statements are split on line breaks and run in one transaction; the second names a
        ' missing table, so the result is False and the count stays 0 because the first insert was
        ' rolled back.
        Assert.False(data.ExecuteMulit_Tr("insert into log values(1)" & vbCrLf & "insert into missing values(2)"))
        Assert.Equal(0, data.ExecuteScalar("select count(*) from log"))
        ' With every statement valid, both inserts are committed.
        Assert.True(data.ExecuteMulit_Tr("insert into log values(1)" & vbCrLf & "insert into log values(2)"))
        Assert.Equal(2, data.ExecuteScalar("select count(*) from log"))
    End Sub

    <Fact>
    Public Sub SortColumnRenumbersAndRowsMoveUpAndDown()
        Dim data = Database("sort_db")
        data.CreateTable("tasks")
        data.CreateColumn("tasks", "sort", SqlDbType.Int)
        For Each value In {"10", "20", "30"}
            data.insert("tasks", {"sort"}, {value})
        Next
        Dim sorts = Function() Column(data.ReadTable("select sort from tasks order by ID"), "sort")
        ' Renumbering gives 0, 1, 2 in the current sort order, which here is 10, 20, 30.
        Assert.True(data.C_SortColumn("tasks", "sort"))
        Assert.Equal({0, 1, 2}, sorts())
        ' MoverTop swaps the given row's sort value with the one just above it: row 3 (value 1)
        ' and row 2 (value 2) trade, giving 0, 2, 1 by ID.
        Assert.True(data.C_SortRowMoverTop("tasks", "sort", "3"))
        Assert.Equal({0, 2, 1}, sorts())
        ' MoverBottom swaps with the one just below: row 1 (value 0) and row 3 (value 1) trade,
        ' giving 1, 2, 0.
        Assert.True(data.C_SortRowMoverBottom("tasks", "sort", "1"))
        Assert.Equal({1, 2, 0}, sorts())
        ' The sort values become 15, 25, 5; renumbering by value keeps their order, so row 3 gets
        ' 0, row 1 gets 1 and row 2 gets 2.
        data.ExecuteNonQuery("update tasks set sort = sort * 10 + 5")
        Assert.True(data.C_SortColumn("tasks", "sort"))
        Assert.Equal({1, 2, 0}, sorts())
        ' An id that is not a plain number makes the move return False.
        Assert.False(data.C_SortRowMoverTop("tasks", "sort", "1; drop table tasks"))
    End Sub

    <Fact>
    Public Sub ExecuteSqlFileRunsGoBatchesInOneTransactionOrEachAlone()
        ' Clearing the shared connection state makes ConString build from the ServerConfig.xml
        ' written below.
        ExecuteSqlFile.default_connectionstring = ""
        ExecuteSqlFile.Con = Nothing
        Dim port = _server.ConnectionString.Split(";"c)(0).Substring("Server=".Length)
        Dim config = Path.Combine(Application.StartupPath, "ServerConfig.xml")
        File.WriteAllText(config, $"<ServerConfig><UserId>sa</UserId><PassWord>secret</PassWord><ServerName>{port}</ServerName><DataBase>master</DataBase></ServerConfig>")
        Try
            Assert.Equal($"server = {port};uid = sa;pwd = secret;database = master", ExecuteSqlFile.ConString)
        Finally
            ' The config is deleted even when the assertion fails, so later tests never read it.
            File.Delete(config)
        End Try
        Dim data As New sql(_server.ConnectionString)
        Dim script = Path.GetTempFileName()
        ' Three batches separated by GO lines, with a blank line before the third, all run in one
        ' transaction.
        File.WriteAllText(script, "create table batches(id int)" & vbCrLf & "GO" & vbCrLf & "insert into batches values(1)" & vbCrLf & "GO" & vbCrLf & vbCrLf & "insert into batches values(2)" & vbCrLf & "GO" & vbCrLf)
        Assert.True(ExecuteSqlFile.ExecuteSqlFile(script))
        Assert.Equal(2, data.ExecuteScalar("select count(*) from batches"))

        File.WriteAllText(script, "insert into batches values(3)" & vbCrLf & "GO" & vbCrLf & "insert into missing values(4)" & vbCrLf & "GO" & vbCrLf)
        ' The second batch fails, so the first is rolled back too and the count stays at 2.
        Assert.False(ExecuteSqlFile.ExecuteSqlFile(script))
        Assert.Equal(2, data.ExecuteScalar("select count(*) from batches"))
        ' A missing script file returns False.
        Assert.False(ExecuteSqlFile.ExecuteSqlFile(script & ".missing"))

        ' Message boxes raised from here on are dismissed and collected.
        Dim boxes = SqlServerFixture.DismissMessageBoxes()
        ' Mode 2 takes the script text and runs each batch on its own: the first insert stays
        ' (count 3), and the failing batch shows exactly one message box.
        Assert.False(ExecuteSqlFile.ExecuteSqlFile(File.ReadAllText(script), 2))
        Assert.Single(boxes)
        Assert.Equal(3, data.ExecuteScalar("select count(*) from batches"))
    End Sub

    <Fact>
    Public Sub PageSourcePagesAQueryAndThePagerBarMovesThroughIt()
        Dim data = Database("page_db")
        data.ExecuteNonQuery("create table pages(id INT IDENTITY(1,1) PRIMARY KEY, label nvarchar(10))")
        For i = 1 To 25
            data.insert("pages", {"label"}, {"row" & i})
        Next
        Dim connection = _server.ConnectionString.Replace("master", "page_db")
        ' 25 rows at 10 per page give 3 pages of 10, 10 and 5 rows.
        Dim source As New data_page_source(connection, "select * from pages", 10)
        Dim ids = Function(table As DataTable) Column(table, "id").Cast(Of Integer)().ToArray()
        Assert.Equal(3L, source.page_count)
        Assert.Equal(Enumerable.Range(1, 10), ids(source.GetData()))
        Assert.Equal(Enumerable.Range(11, 10), ids(source.GetNextData()))
        Assert.Equal(Enumerable.Range(21, 5), ids(source.GetNextData()))
        ' Asking for the next page while on the last one returns the last page again.
        Assert.Equal(Enumerable.Range(21, 5), ids(source.GetNextData()))
        Assert.Equal(Enumerable.Range(11, 10), ids(source.GetPreData()))
        ' GetCoustData takes a 1-based page number.
        Assert.Equal(Enumerable.Range(1, 10), ids(source.GetCoustData(1)))
        source.GetCoustData(3)
        ' After jumping to page 3, resizing to 20 leaves 2 pages, and the next page returned is
        ' the last one, rows 21–25.
        source.page_size = 20
        Assert.Equal(2L, source.page_count)
        Assert.Equal(Enumerable.Range(21, 5), ids(source.GetNextData()))

        Dim empty As New data_page_source(connection, "select * from pages where id > 100", 10)
        ' An empty result reports page_index as the string "0" and has no next page, so
        ' GetNextData gives Nothing.
        Assert.Equal("0", empty.page_index)
        Assert.Null(empty.GetNextData())

        ' The pager bar is checked on a shown form, with the grid passed through IntDataGridview
        ' first.
        Using form As New Form()
            Dim bar As New FlowLayoutPanel()
            Dim grid As New DataGridView()
            form.Controls.Add(bar)
            form.Controls.Add(grid)
            othen_function.IntDataGridview(grid)
            form.Show()
            Dim pager As New add_pange_control(bar, New data_page_source(connection, "select * from pages", 10), grid)
            ' The bar's second control shows the current and total page, 1/3 at the start;
            ' clicking the 下一页 button moves it to 2/3 and fills the grid from id 11.
            Assert.Equal("页 1/3 共页", bar.Controls(1).Text)
            bar.Controls.OfType(Of Button)().First(Function(b) b.Text = "下一页").PerformClick()
            Assert.Equal("页 2/3 共页", bar.Controls(1).Text)
            Assert.Equal(11, grid.Rows(0).Cells("id").Value)
        End Using
    End Sub
End Class
