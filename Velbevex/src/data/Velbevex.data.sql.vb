Imports System.Text
Imports System.Data.Sql
Imports System.Data.SqlClient
Namespace data
''' <summary>
''' Holds one connection string and offers SQL Server helpers built on it; most helpers open a fresh
''' SqlConnection for each call, so no connection or transaction is shared between calls. Only
''' sqlcmd and isDatabaseConnection switch the target database, and they do it by text replacement
''' in that string.
''' </summary>
Public Class sql
    Public Enum SqlDataType
        Bit_' 位（1位）
        Int_ ' 整数（4字节）
        Float_ ' 浮点数（8字节）
        Decimal_ ' 浮点数（整型部分和小数部分可以指定长度）
        Time_ ' 时间（hh:mm:ss,不含日期；3字节）
        Date_ ' 日期（yyyy-mm-dd，;3字节）
        DateTime_ '日期时间（yyyy-mm-dd,hh:mm:ss；8字节）
        DateTime2_ '日期时间精度更高（yyyy-mm-dd,hh:mm:ss ；8字节）
        DateTimeOffset_ '日期时间精度更高(yyyy-mm-dd,hh:mm:ss ；8字节)
        Money_ ' 货币（8字节）
        Xml_ ' xml
        NText_ '  存储长度范围0到2^31-1个字符（2个字节每字符）unicode
        NvarChar_ '  存储长度范围1到4000个字符（2个字节每字符）unicode
        VarChar_ '  存储长度范围1到8000个字符 （1个字节每字符）ascii
        Image_ ' 二进制数据（长度可达2^31-1字节）
    End Enum
    ''' <summary>
    ''' Every query method builds its connection from this string. The parameterless constructor
    ''' leaves it empty, so it must be set before any call; isDatabaseConnection returns False while
    ''' it is empty.
    ''' </summary>
    Public default_connectionstring As String = ""
    ''' <summary>
    ''' sqlcmd and isDatabaseConnection search the connection string for this text and replace it.
    ''' It is a plain substring replace, so every occurrence of the text anywhere in the string is
    ''' swapped, not only the database part.
    ''' </summary>
    Public default_databasename As String = "master"
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Appends a 120-second connection timeout. For example, "Server=.;Database=x" becomes
    ''' "Server=.;Database=x;Connection Timeout=120", and "Server=.;Database=x;" only gets the key
    ''' added. An empty string makes Substring(-1, 1) throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub New(connectionstring As String, Optional default_databasename As String = "")
        Me.default_connectionstring = connectionstring
        ' The "master" default is kept unless a non-empty name is given.
        If Not String.IsNullOrEmpty(default_databasename) Then Me.default_databasename = default_databasename
        If Me.default_connectionstring.Substring(Me.default_connectionstring.Length - 1, 1) = ";" Then
            Me.default_connectionstring += "Connection Timeout=120"
        Else
            Me.default_connectionstring += ";Connection Timeout=120"
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row is affected. ExecuteNonQuery reports -1 for
    ''' statements such as CREATE, BACKUP or RESTORE, so those return False even on success. The
    ''' Database_* callers therefore ignore this result and check the outcome themselves.
    ''' </summary>
    Public Function sqlcmd(sqlcmda As String, Optional databasename As String = "") As Boolean ''sql执行
        Dim tem_connectionstring As String = Me.default_connectionstring
        ' For example, "Server=.;Database=master" with databasename "shop" becomes
        ' "Server=.;Database=shop". If the default name is absent from the string, the string is
        ' left as it is.
        If Not String.IsNullOrEmpty(databasename) Then tem_connectionstring = tem_connectionstring.Replace(Me.default_databasename, databasename)
        Using sqlconn As New SqlConnection(tem_connectionstring)
            Dim comm As New SqlCommand(sqlcmda, sqlconn)
            Try
                sqlconn.Open()
                Dim i As Integer = comm.ExecuteNonQuery()
                If i > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Try
                    Dim errtext As String = vbCrLf & vbCrLf & vbCrLf & vbCrLf
                    ' If(ex.InnerException, ex) takes the inner exception when there is one, so
                    ' the method name and stack trace come from the root cause. The text is
                    ' appended to log.txt in the application's startup folder. If writing the log
                    ' throws, the empty Catch lets the function end with the Boolean default,
                    ' False.
                    errtext = "Sql error：" + ex.Message + vbCrLf + If(ex.InnerException, ex).TargetSite.Name + vbCrLf + If(ex.InnerException, ex).StackTrace
                    My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\log.txt", errtext, True)
                    Return False
                Catch
                End Try
            End Try
        End Using
    End Function

    Public Function insert(tablename As String, DataColumns As String(), DataValues As String()) As Boolean
        Dim conn As New SqlConnection(Me.default_connectionstring) '连接

        Try
            conn.Open()
            Dim sqlstr As String = ""
            Dim columnstr As String = ""
            For Each a As String In DataColumns
                columnstr += a + ","
            Next
            ' Drops the trailing comma left by the loop.
            columnstr = columnstr.Substring(0, columnstr.Length - 1)
            Dim valuesstr As String = ""
            For n As Integer = 0 To DataValues.Length - 1
                valuesstr += "@v" & n & ","
            Next
            valuesstr = valuesstr.Substring(0, valuesstr.Length - 1)
            sqlstr = "insert into " & tablename + "(" + columnstr + ") values(" + valuesstr + ")"

            Dim comm As New SqlCommand(sqlstr, conn)
            For n As Integer = 0 To DataValues.Length - 1
                ' A Nothing value is sent as an empty string, so the parameter is never null. All
                ' values are passed as strings and SQL Server converts them to the column types.
                comm.Parameters.AddWithValue("@v" & n, If(DataValues(n), ""))
            Next
            Dim i As Integer = comm.ExecuteNonQuery()
            If i > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            MsgBox(ex.Message)
        Finally
            If Not (conn Is Nothing) Then
                conn.Dispose()
            End If
        End Try
    End Function
    Public Function update(tablename As String, namevalues As Dictionary(Of String, String), Optional ifwhere As String = "") As Boolean
        Dim conn As New SqlConnection(Me.default_connectionstring) '连接
        Try
            conn.Open()
            Dim sqlstr As String = ""
            Dim comm As New SqlCommand("", conn)
            Dim index As Integer = 0
            For Each namevalue As KeyValuePair(Of String, String) In namevalues
                sqlstr &= namevalue.Key & "=@setv" & index & ","
                ' Parameter names use the same running index as the SET text, so each name lines
                ' up with its value.
                comm.Parameters.AddWithValue("@setv" & index, If(namevalue.Value, ""))
                index += 1
            Next
            sqlstr = sqlstr.Substring(0, sqlstr.Length - 1)
            sqlstr = "update " + tablename + " set  " + sqlstr + " " & ifwhere
            comm.CommandText = sqlstr
            Dim i As Integer = comm.ExecuteNonQuery()
            If i > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            If conn.State = ConnectionState.Open Then
                conn.Close()
            End If
            MsgBox(ex.Message)
        Finally
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as a string, or devale when that value is DBNull.
    ''' When no row comes back, ExecuteScalar gives Nothing rather than DBNull, so the result is
    ''' Nothing instead of devale. Errors are logged like in sqlcmd and produce "".
    ''' </summary>
    Public Function sqlcmd_Scalar(sqlcomd As String, Optional devale As String = "") As String
        Dim sqlconn As New SqlConnection(Me.default_connectionstring)
        Dim comm As New SqlCommand(sqlcomd, sqlconn)
        Try
            sqlconn.Open()
            Dim reads As Object = comm.ExecuteScalar
            If IsDBNull(reads) Then
                Return devale
            Else
                Return reads
            End If
        Catch ex As Exception
            Try
                Dim errtext As String = vbCrLf & vbCrLf & vbCrLf & vbCrLf
                errtext = "Sql error：" + ex.Message + vbCrLf + If(ex.InnerException, ex).TargetSite.Name + vbCrLf + If(ex.InnerException, ex).StackTrace
                My.Computer.FileSystem.WriteAllText(Application.StartupPath + "\log.txt", errtext, True)
                Return ""
            Catch
                Return ""
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns an open reader opened with CommandBehavior.CloseConnection, so closing the reader
    ''' also closes its connection; the caller owns that close. On failure it shows a message
    ''' prefixed "mk_" and returns Nothing. Read below does the same.
    ''' </summary>
    Public Function getred(sqlcomd As String) As SqlDataReader
        Dim sqlconn As New SqlConnection(Me.default_connectionstring)
        Dim comm As New SqlCommand(sqlcomd, sqlconn)
        Try
            sqlconn.Open()
            Return comm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            If sqlconn.State = ConnectionState.Open Then
                sqlconn.Close()
            End If
            MsgBox("mk_" + ex.Message)
        Finally
            If Not (comm Is Nothing) Then
                comm.Dispose()
            End If
        End Try
    End Function

    Public Function Read(sqlcomd As String) As SqlDataReader
        Dim sqlconn As New SqlConnection(Me.default_connectionstring)
        Dim comm As New SqlCommand(sqlcomd, sqlconn)
        Try
            sqlconn.Open()
            Return comm.ExecuteReader(CommandBehavior.CloseConnection)
        Catch ex As Exception
            If sqlconn.State = ConnectionState.Open Then
                sqlconn.Close()
            End If
            MsgBox("mk_" + ex.Message)
        Finally
            If Not (comm Is Nothing) Then
                comm.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Fill opens and closes the connection itself. Exceptions are not caught and reach the caller.
    ''' </summary>
    Public Function Get_Table_Apd(sqlcomd As String) As DataTable
        Dim reads As New SqlDataAdapter(sqlcomd, Me.default_connectionstring)
        Dim datas As New DataTable
        reads.Fill(datas)
        Return datas
    End Function

    ''' <summary>
    ''' Same as Get_Table_Apd, except that errors are swallowed. The caller gets whatever rows were
    ''' filled, often an empty table, and cannot tell an error from an empty result.
    ''' </summary>
    Public Function ReadTable(sqlcomd As String) As DataTable
        Dim reads As New SqlDataAdapter(sqlcomd, Me.default_connectionstring)
        Dim datas As New DataTable
        Try
            reads.Fill(datas)
            Return datas
        Catch ex As Exception
            Return datas
        End Try
    End Function

    ''' <summary>
    ''' SqlCommandBuilder generates the insert, update and delete commands from the select text, so
    ''' that select must return the table's primary key or a unique column. Update opens the
    ''' connection as needed and returns the number of rows changed from nowdatatable's pending
    ''' edits.
    ''' </summary>
    Public Function update_table_apd(sqlcmd As String, nowdatatable As DataTable) As Integer
        Using conn As New SqlConnection(default_connectionstring)
            Dim dap As New SqlDataAdapter
            dap.SelectCommand = New SqlCommand(sqlcmd, conn)
            Dim build As New SqlCommandBuilder(dap)
            Return dap.Update(nowdatatable)
        End Using
    End Function

    ''' <summary>
    ''' Nothing is caught here, so errors reach the caller. The result is the affected row count, or
    ''' -1 for DDL, which is why the Create* and Delete* helpers re-check existence instead of
    ''' trusting it.
    ''' </summary>
    Public Function ExecuteNonQuery(SqlCommand As String) As Integer
        Using sqlconn As New SqlConnection(Me.default_connectionstring)
            sqlconn.Open()
            Dim sql As New SqlClient.SqlCommand(SqlCommand, sqlconn)
            Return sql.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Adds the caller's parameter objects as they are. A Nothing array fails in the For Each.
    ''' </summary>
    Public Function ExecuteNonQuery(SqlCommand As String, SqlParam As SqlParameter()) As Integer
        Using sqlconn As New SqlConnection(Me.default_connectionstring)
            sqlconn.Open()
            Dim sql As New SqlClient.SqlCommand(SqlCommand, sqlconn)
            For Each para As SqlParameter In SqlParam
                sql.Parameters.Add(para)
            Next
            Return sql.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Opens the connection with no error handling, so failures throw rather than return Nothing.
    ''' Callers must close or dispose the reader to release the connection through CloseConnection.
    ''' </summary>
    Public Function ExecuteReader(SqlCommand As String) As SqlDataReader
        Dim sqlconn As New SqlConnection(Me.default_connectionstring)
        sqlconn.Open()
        Dim sql As New SqlClient.SqlCommand(SqlCommand, sqlconn)
        Return sql.ExecuteReader(CommandBehavior.CloseConnection)
    End Function

    ''' <summary>
    ''' Returns the raw value: Nothing when there is no row, DBNull when the value is NULL.
    ''' IsDataExists and DeleteColumn depend on this.
    ''' </summary>
    Public Function ExecuteScalar(SqlCommand As String) As [Object]
        Using sqlconn As New SqlConnection(Me.default_connectionstring)
            sqlconn.Open()
            Dim sql As New SqlClient.SqlCommand(SqlCommand, sqlconn)
            Return sql.ExecuteScalar
        End Using
    End Function

    ''' <summary>
    ''' SqlCommand holds the stored procedure's name, not SQL text, because CommandType is
    ''' StoredProcedure.
    ''' </summary>
    Public Function ExecuteProcedure(SqlCommand As String, SqlParam As SqlParameter()) As Integer
        Using sqlconn As New SqlConnection(Me.default_connectionstring)
            sqlconn.Open()
            Dim sql As New SqlClient.SqlCommand(SqlCommand, sqlconn)
            sql.CommandType = CommandType.StoredProcedure
            For Each para As SqlParameter In SqlParam
                sql.Parameters.Add(para)
            Next
            Return sql.ExecuteNonQuery
        End Using
    End Function

    ''' <summary>
    ''' Splits the script at line breaks and runs each piece in order on one command inside one
    ''' transaction. The commit happens only after every piece succeeds; any exception rolls back
    ''' all of them and returns False. T-SQL variables live only within one piece, so scripts that
    ''' declare variables, such as the C_Sort* ones, are kept on a single line.
    ''' </summary>
    Public Function ExecuteMulit_Tr(Sql As String) As Boolean
        Using sqlconn As New SqlConnection(Me.default_connectionstring)
            sqlconn.Open()
            Dim sqltransaction As SqlTransaction = sqlconn.BeginTransaction ''事务
            Dim com As New SqlCommand("", sqlconn)
            com.Transaction = sqltransaction
            Try
                Dim sqls() As String = Sql.Split(vbCrLf)
                For Each sqlstr As String In sqls
                    com.CommandText = sqlstr
                    com.ExecuteNonQuery()
                Next
                sqltransaction.Commit()
                sqlconn.Close()
                Return True
            Catch ex As Exception
                Try
                    sqltransaction.Rollback()
                Catch ex1 As Exception
                    ' A failed rollback is only written to the console; the function still returns
                    ' False below.
                    Console.WriteLine("Sql执行命令回滚失败" + vbNewLine + ex.Message)
                End Try
                Console.WriteLine("Sql执行失败" + ex.Message)
                Return False
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Renumbers the column to 0..n-1 by its current value, with ties broken by id. For example,
    ''' ids 1, 2, 3 with values 5, 5, 9 become 0, 1, 2. Runs as one statement through
    ''' ExecuteMulit_Tr.
    ''' </summary>
    Public Function C_SortColumn(TableName As String, ColumnName As String) As Boolean
        ''自动排序
        Dim sqlstr As String = "update dbo.Frame_Project set ProjectSort=b.rn from (select id, row_number() over(order by ProjectSort asc, id asc)-1 as rn from dbo.Frame_Project) b where dbo.Frame_Project.id=b.id"
        ' The table name is substituted first, so any "ProjectSort" inside TableName is replaced
        ' by ColumnName as well.
        sqlstr = sqlstr.Replace("dbo.Frame_Project", TableName).Replace("ProjectSort", ColumnName)
        If Me.ExecuteMulit_Tr(sqlstr) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Swaps the row's sort value with the nearest smaller value. For example, ids 9, 4, 7 holding
    ''' 1, 2, 3: moving 7 picks id 4 (value 2), leaving 7=2 and 4=3. A row already at the top
    ''' changes nothing but still returns True. Comparisons are strict, so rows sharing a value are
    ''' skipped; after C_SortColumn, values are distinct and each move swaps exactly one neighbour.
    ''' </summary>
    Public Function C_SortRowMoverTop(TableName As String, ColumnName As String, RowId As String)
        ''向上移动
        Dim rowIdValue As Integer
        ' A non-integer RowId returns False before any SQL runs, and only the parsed integer is
        ' placed in the script.
        If Not Integer.TryParse(RowId, rowIdValue) Then Return False
        Dim sqlstr As String = "declare @CurrentId int=" & rowIdValue & ", @Currentvalue nvarchar(max); select @Currentvalue=ProjectSort from dbo.Frame_Project where id=@currentid; if exists(select top 1 * from dbo.Frame_Project where ProjectSort<@Currentvalue  order by ProjectSort desc) begin declare @TargetId int, @TargetValue nvarchar(max); select top 1 @TargetId=id,@targetvalue=ProjectSort from dbo.Frame_Project where ProjectSort<@Currentvalue  order by ProjectSort desc; update dbo.Frame_Project set ProjectSort=@targetvalue where id=@currentid; update dbo.Frame_Project set ProjectSort=@Currentvalue where id=@TargetId; end "
        sqlstr = sqlstr.Replace("dbo.Frame_Project", TableName).Replace("ProjectSort", ColumnName)
        If Me.ExecuteMulit_Tr(sqlstr) Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Mirror of C_SortRowMoverTop: swaps with the nearest larger value. The exists test only
    ''' checks that such a row exists, while the ascending select picks the closest one.
    ''' </summary>
    Public Function C_SortRowMoverBottom(TableName As String, ColumnName As String, RowId As String)
        ''向下移动
        Dim rowIdValue As Integer
        If Not Integer.TryParse(RowId, rowIdValue) Then Return False
        Dim sqlstr As String = "declare @CurrentId int=" & rowIdValue & ", @Currentvalue nvarchar(max); select @Currentvalue=ProjectSort from dbo.Frame_Project where id=@currentid; if exists(select top 1 * from dbo.Frame_Project where ProjectSort>@Currentvalue  order by ProjectSort desc) begin declare @TargetId int, @TargetValue nvarchar(max); select top 1 @TargetId=id,@targetvalue=ProjectSort from dbo.Frame_Project where ProjectSort>@Currentvalue  order by ProjectSort asc; update dbo.Frame_Project set ProjectSort=@targetvalue where id=@currentid; update dbo.Frame_Project set ProjectSort=@Currentvalue where id=@TargetId; end "
        sqlstr = sqlstr.Replace("dbo.Frame_Project", TableName).Replace("ProjectSort", ColumnName)
        If Me.ExecuteMulit_Tr(sqlstr) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Lists database names from master.dbo.sysdatabases. The array grows by one slot per row, so
    ''' after two rows its length is 2. Closing the reader also closes the connection opened by
    ''' ExecuteReader.
    ''' </summary>
    Public Function GetDataBaseName() As String()
        Dim datareader As SqlDataReader
        Dim names As String() = {}
        datareader = Me.ExecuteReader("select * From master.dbo.sysdatabases")
        If IsNothing(datareader) Then
            Return names
        Else
            Do While datareader.Read
                ReDim Preserve names(names.Count)
                names(names.Count - 1) = datareader("Name").ToString

            Loop
            datareader.Close()
            Return names
        End If

    End Function

    ''' <summary>
    ''' Returns the sysdatabases filename column, which is the primary data file's path. An unknown
    ''' name gives Nothing. Quotes are doubled, so O'Brien becomes 'O''Brien'.
    ''' </summary>
    Public Function GetDataBaseFilePath(DataBaseName As String) As String
        ''获取数据库mdf文件的地址
        Dim datapath As String = Me.ExecuteScalar("select filename From master.dbo.sysdatabases where name='" & DataBaseName.Replace("'", "''") & "'")
        Return datapath
    End Function

    ''' <summary>
    ''' Lists the columns of the first user table (type 'u') with that name. An unknown table yields
    ''' an empty array.
    ''' </summary>
    Public Function GetColumnName(TableName As String) As String()
        Dim datareader As SqlDataReader
        Dim names As String() = {}
        datareader = Me.ExecuteReader("select name from [syscolumns] where [id] = (SELECT TOP 1 [id] from [sysobjects] where [type] = 'u' AND name='" & TableName.Replace("'", "''") & "')")
        If IsNothing(datareader) Then
            Return names
        Else
            Do While datareader.Read
                ReDim Preserve names(names.Count)
                names(names.Count - 1) = datareader("name").ToString
            Loop
            datareader.Close()
            Return names
        End If
    End Function

    ''' <summary>
    ''' Enumerates the SQL Server instances visible on the network through SqlDataSourceEnumerator.
    ''' The returned table has ServerName, InstanceName, IsClustered and Version columns.
    ''' </summary>
    Public Function GetServerInfo() As DataTable
        Dim instance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        Dim table As DataTable = instance.GetDataSources
        Return table
    End Function

    ''' <summary>
    ''' Returns True at once when the database is absent. Otherwise it sets the database offline
    ''' with ROLLBACK IMMEDIATE to end other sessions, then detaches it, sending both lines as one
    ''' batch to master. Success is judged only by the database being gone afterwards.
    ''' </summary>
    Public Function Database_separation(databasename As String) As Boolean
        '数据库分离
        If Me.isDatabaseExists(databasename) = False Then Return True

        Dim sqlcmda As String = "alter database " & databasename & " set offline with ROLLBACK IMMEDIATE" & vbNewLine
        sqlcmda = sqlcmda & "EXEC sp_detach_db " & databasename & vbNewLine
        Me.sqlcmd(sqlcmda, "master")
        If Me.isDatabaseExists(databasename) = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Attaches the database from the given data file through master. The sqlcmd result is ignored,
    ''' and success means the name now appears in sysdatabases.
    ''' </summary>
    Public Function Database_additional(databasename As String, MDF_fielname As String) As Boolean
        '附加数据库
        Dim sqlcmda As String = ""
        sqlcmda &= "CREATE DATABASE " + databasename + " ON (FILENAME ='" + MDF_fielname.Replace("'", "''") + "') FOR ATTACH"
        Me.sqlcmd(sqlcmda, "master")
        Console.WriteLine(sqlcmda)
        If Me.isDatabaseExists(databasename) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs on the default database, not master. Success is judged by File.Exists, which checks the
    ''' path on the machine running this code, while SQL Server writes the file on the server's
    ''' machine.
    ''' </summary>
    Public Function Database_Backup(databasename As String, filename As String) As Boolean
        '数据库备份
        Dim sqlcmda As String = "backup database " + databasename + "  to disk= '" & filename.Replace("'", "''") & "'"
        Me.sqlcmd(sqlcmda)
        If System.IO.File.Exists(filename) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Restores from a backup file through master. Without savedir, files go back to the paths
    ''' recorded in the backup. With savedir, the logical files ScourceDataBaseName and
    ''' ScourceDataBaseName_log are moved, and savedir is joined directly, so it must end with a
    ''' backslash. For example, "D:\db\" and "shop" give D:\db\shop.mdf and D:\db\shop_log.ldf.
    ''' </summary>
    Public Function Database_Backup_Restore(bak_filename As String, databasename As String, Optional ScourceDataBaseName As String = "", Optional savedir As String = "") As Boolean
        '数据库还原
        Dim sqlcmda As String = ""
        If String.IsNullOrEmpty(savedir) Then
            sqlcmda &= "RESTORE DATABASE " + databasename + " FROM DISK = '" + bak_filename.Replace("'", "''") + "'"
        Else
            Dim saveMDF As String = (savedir & databasename & ".mdf").Replace("'", "''")
            Dim saveLDF As String = (savedir & databasename & "_log.ldf").Replace("'", "''")
            sqlcmda &= "RESTORE DATABASE " + databasename + " FROM DISK = '" + bak_filename.Replace("'", "''") + "' WITH MOVE '" & ScourceDataBaseName.Replace("'", "''") & "' TO '" & saveMDF & "', MOVE '" & ScourceDataBaseName.Replace("'", "''") & "_log' TO '" & saveLDF & "'"
            Console.WriteLine(sqlcmda)
        End If

        Me.sqlcmd(sqlcmda, "master")
        If Me.isDatabaseExists(databasename) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Exceptions from ExecuteNonQuery, for example when the database already exists, reach the
    ''' caller. Otherwise the existence check decides the result.
    ''' </summary>
    Public Function CreateDataBase(DataBaseName As String) As Boolean
        Dim sqlcmd As String = "CREATE DATABASE " + DataBaseName
        Me.ExecuteNonQuery(sqlcmd)
        If Me.isDatabaseExists(DataBaseName) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates a table whose only column is an identity primary key ID starting at 1 in steps of 1;
    ''' CreateColumn adds the rest.
    ''' </summary>
    Public Function CreateTable(TableName As String) As Boolean
        Dim sqlcmd As String = "create TABLE " + TableName + "(ID INT IDENTITY(1,1) PRIMARY KEY)"
        Me.ExecuteNonQuery(sqlcmd)
        If Me.IsTableExists(TableName) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the SqlDbType to a column definition, mostly with a default value; Char maps to
    ''' VARCHAR(8000). Any other type leaves SqlType empty, the statement then has no type, and SQL
    ''' Server rejects it, so ExecuteNonQuery throws.
    ''' </summary>
    Public Function CreateColumn(TableName As String, ColumnName As String, Tem_SqlType As SqlDbType) As Boolean
        Dim SqlType As String = ""
        Select Case Tem_SqlType

            Case SqlDbType.NText
                SqlType = " NTEXT DEFAULT ''"
            Case SqlDbType.NVarChar
                SqlType = " NVARCHAR(MAX) DEFAULT ''"
            Case SqlDbType.Int
                SqlType = " INT DEFAULT 0"
            Case SqlDbType.Xml
                SqlType = " XML"
            Case SqlDbType.Decimal
                SqlType = " DECIMAL DEFAULT 0"
            Case SqlDbType.Float
                SqlType = " Float DEFAULT 0"
            Case SqlDbType.Time
                SqlType = " TIME DEFAULT GETDATE()"
            Case SqlDbType.Char
                SqlType = " VARCHAR(8000) DEFAULT ''"
            Case SqlDbType.Money
                SqlType = " Money"
            Case SqlDbType.Bit
                SqlType = " BIT DEFAULT '0'"
            Case SqlDbType.Date
                SqlType = " Date DEFAULT GETDATE()"
            Case SqlDbType.DateTime
                SqlType = " DateTime DEFAULT GETDATE()"
            Case SqlDbType.DateTime2
                SqlType = " DateTime2 DEFAULT GETDATE()"
            Case SqlDbType.DateTimeOffset
                SqlType = " DateTimeOffset DEFAULT GETDATE()"
            Case Else

        End Select
        Dim sqlcmd As String = "alter table " & TableName & " add " & ColumnName & " " & SqlType
        Me.ExecuteNonQuery(sqlcmd)
        If Me.IsColumnExists(TableName, ColumnName) Then
            Return True
        Else
            Return False
        End If


    End Function

    Public Function DeleteDataBase(DataBaseName As String) As Boolean
        ''删除数据库
        Dim sqlstr As String = "DROP DATABASE " & DataBaseName
        Me.ExecuteNonQuery(sqlstr)
        If Me.isDatabaseExists(DataBaseName) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function DeleteTable(TabelName As String) As Boolean
        ''删除表
        Dim sqlstr As String = "DROP TABLE " & TabelName
        Me.ExecuteNonQuery(sqlstr)
        If Me.IsTableExists(TabelName) Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Function DeleteColumn(TableName As String, ColumnName As String) As Boolean
        ' First looks up the table's object id, reusing defaultName for it. An unknown table
        ' returns False before anything is dropped.
        Dim defaultName = Convert.ToString(Me.ExecuteScalar("SELECT TOP 1 [id] from [sysobjects] where [type] = 'u' and NAME='" & TableName.Replace("'", "''") & "'"))
        If String.IsNullOrEmpty(defaultName) Then
            Return False
        End If
        ' SQL Server will not drop a column that a constraint depends on. When a constraint is
        ' found, its name is fetched, then the constraint and the column are dropped as two lines
        ' in one transaction.
        If Me.IsDataExists("SELECT top 1 c.name from sysconstraints a inner join syscolumns b on a.colid=b.colid inner join sysobjects c on a.constid=c.id where a.id=object_id('" & TableName.Replace("'", "''") & "') and b.name='" & ColumnName.Replace("'", "''") & "'") Then
            ''如果是默认值

            defaultName = Me.ExecuteScalar("SELECT top 1 c.name from sysconstraints a inner join syscolumns b on a.colid=b.colid inner join sysobjects c on a.constid=c.id where a.id=object_id('" & TableName.Replace("'", "''") & "') and b.name='" & ColumnName.Replace("'", "''") & "'").ToString
            Dim columnsqlstr As String = "ALTER TABLE " & TableName & " DROP CONSTRAINT " & defaultName
            columnsqlstr &= vbNewLine & "alter table " & TableName & " drop column " & ColumnName
            If Not Me.ExecuteMulit_Tr(columnsqlstr) Then
                Return False
            End If
        Else
            Dim sqlstr As String = "alter table " & TableName & " drop column " & ColumnName
            ' DDL reports -1, not 0, so in practice the existence check below decides the result.
            If Me.ExecuteNonQuery(sqlstr) = 0 Then
                Return False
            End If
        End If
        If Me.IsColumnExists(TableName, ColumnName) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Targets databasename, or master when none is given, by substituting the default name in the
    ''' connection string. Returns True only when Open succeeds. An empty connection string returns
    ''' False before any attempt.
    ''' </summary>
    Public Function isDatabaseConnection(Optional databasename As String = "") As Boolean
        '配置好默认连接语句
        Dim tem_constr As String = Me.default_connectionstring
        If Not String.IsNullOrEmpty(databasename) Then
            tem_constr = tem_constr.Replace(Me.default_databasename, databasename)
        Else
            tem_constr = tem_constr.Replace(Me.default_databasename, "master")
        End If
        If String.IsNullOrEmpty(Me.default_connectionstring) Then Return False
        Using myCn As New SqlConnection(tem_constr)
            Try

                myCn.Open()
                If myCn.State = ConnectionState.Open Then
                    Return True

                End If
                myCn.Close()
            Catch ex As Exception
                If myCn.State = ConnectionState.Open Then
                    myCn.Close()
                End If
                Return False
            End Try
            Return False
        End Using
    End Function

    ''' <summary>
    ''' Wraps the sysdatabases lookup in IsDataExists, so any matching row means the database
    ''' exists.
    ''' </summary>
    Public Function isDatabaseExists(DatabaseName As String) As Boolean
        Dim sqlstr As String = "select * From master.dbo.sysdatabases where name='" & DatabaseName.Replace("'", "''") & "'"
        If Me.IsDataExists(sqlstr) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' HasRows is true when at least one user table ('U') has that name. The Using block disposes
    ''' the reader, which closes its connection through CloseConnection.
    ''' </summary>
    Public Function IsTableExists(TableName As String) As Boolean
        Dim sqlcomd As String = "select name from sysobjects where xtype='U' AND name='" & TableName.Replace("'", "''") & "'"
        Dim datareader As SqlDataReader
        datareader = Me.ExecuteReader(sqlcomd)
        Using datareader
            If Not IsNothing(datareader) And datareader.HasRows Then
                Return True
            Else
                Return False
            End If
        End Using
    End Function

    ''' <summary>
    ''' Counts rows in syscolumns for the first user table with that name whose column matches
    ''' ColumnName; an unknown table gives no rows and so False.
    ''' </summary>
    Public Function IsColumnExists(TableName As String, ColumnName As String) As Boolean
        Dim sqlcmd As String = "select name from [syscolumns] where [id] = (SELECT TOP 1 [id] from [sysobjects] where [type] = 'u' AND name='" & TableName.Replace("'", "''") & "') AND NAME='" & ColumnName.Replace("'", "''") & "'"
        If Me.IsDataExists(sqlcmd) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Wraps the query as a derived table and counts its rows. For example, "select * from t where
    ''' id=3" becomes "SELECT COUNT(*)  FROM (select * from t where id=3) ab". As a derived table,
    ''' the inner query cannot use ORDER BY without TOP, and every column it returns must have a
    ''' name.
    ''' </summary>
    Public Function IsDataExists(SqlSelectString As String) As Boolean
        '是否存在
        Dim sqlcmd As String = "SELECT COUNT(*)  FROM (" + SqlSelectString + ") ab"
        Dim i As Integer = Me.ExecuteScalar(sqlcmd)
        If i > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

End Class

End Namespace
