' Wraps SQL Server access behind one stored connection string: single statements, parameterized
' inserts and updates, scalar reads, readers, DataTable fill and write-back, and database detach,
' attach, backup and restore. Targeting another database means replacing the text of
' default_databasename in the connection string, so that name must match the one spelled there.
' Caught errors are shown in a message box before returning the type's default, except in
' isDatabaseConnection and isDatabaseExists, which return False silently. The maintenance methods
' ignore sqlcmd's result and judge success by checking sysdatabases or the backup file afterwards.
Imports System.Data.SqlClient

Namespace lh.data
Class SqlHelper
    ''' <summary>
    ''' Must be set before any query; the parameterless constructor leaves it empty.
    ''' </summary>
    Public default_connectionstring As String = ""
    ''' <summary>
    ''' Must appear literally in default_connectionstring, because sqlcmd and isDatabaseConnection
    ''' swap every occurrence of it by plain text replacement.
    ''' </summary>
    Public default_databasename As String = "master"
    Public Sub New()

    End Sub
    Public Sub New(ByVal connectionstring As String, Optional ByVal default_databasename As String = "")
        Me.default_connectionstring = connectionstring
        ' An empty name keeps master.
        If Not String.IsNullOrEmpty(default_databasename) Then Me.default_databasename = default_databasename
    End Sub
    Public Function sqlcmd(ByVal sqlcmda As String, Optional ByVal databasename As String = "") As Boolean
        Dim connectionString As String = Me.default_connectionstring
        Dim is_db_connection As Boolean = Not String.IsNullOrEmpty(databasename)
        ' For example "Server=s;Database=master;" with databasename "Shop" becomes
        ' "Server=s;Database=Shop;".
        If is_db_connection Then
            connectionString = connectionString.Replace(default_databasename, databasename)
        End If
        Using nowconn As New SqlClient.SqlConnection(connectionString)
            Try
                Dim nowcomd As New SqlClient.SqlCommand(sqlcmda, nowconn)
                nowconn.Open()
                ' ExecuteNonQuery counts rows touched by INSERT, UPDATE and DELETE and returns -1
                ' for other statements, so ALTER DATABASE, RESTORE or BACKUP give False here even
                ' when they succeed.
                Dim intRows As Integer = nowcomd.ExecuteNonQuery()
                If intRows > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' After the message the function ends without a Return, so the caller gets False.
                MsgBox(ex.Message)
            End Try
        End Using
    End Function
    Public Function insert(ByVal tablename As String, ByVal DataColumns() As String, ByVal DataValues() As String) As Boolean
        Using nowconn As New SqlClient.SqlConnection(Me.default_connectionstring)
            Try
                nowconn.Open()
                Dim sqlstring As String = ""
                Dim columst As String = ""
                For Each cols As String In DataColumns
                    columst += cols & ","
                Next
                ' Drops the trailing comma; an empty DataColumns array makes Substring throw,
                ' which the Catch reports as a failure.
                columst = columst.Substring(0, columst.Length - 1)
                Dim valuesst As String = ""
                For i As Integer = 0 To DataValues.Length - 1
                    valuesst += "@p" & i & ","
                Next
                valuesst = valuesst.Substring(0, valuesst.Length - 1)
                ' Table T, columns {"a","b"} and values {"1", Nothing} give "insert into T(a,b)
                ' values(@p0,@p1)" with @p1 bound to an empty string; table and column names go in
                ' as text, only values are parameters.
                sqlstring = "insert into " & tablename & "(" & columst & ") values(" & valuesst & ")"
                Dim nowcomd As New SqlClient.SqlCommand(sqlstring, nowconn)
                For i As Integer = 0 To DataValues.Length - 1
                    nowcomd.Parameters.AddWithValue("@p" & i, If(DataValues(i), ""))
                Next
                Dim intRows As Integer = nowcomd.ExecuteNonQuery()
                If intRows > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                If nowconn.State = ConnectionState.Open Then
                    nowconn.Close()
                End If
                MsgBox(ex.Message)
            End Try
        End Using
    End Function
    Public Function update(ByVal tablename As String, ByVal namevalues As Dictionary(Of String, String), Optional ByVal ifwhere As String = "") As Boolean
        Dim nowconn As New SqlClient.SqlConnection(Me.default_connectionstring)
        Try
            nowconn.Open()
            Dim sqlstring As String = ""
            Dim nowcomd As New SqlClient.SqlCommand()
            Dim paramIndex As Integer = 0
            For Each item In namevalues
                ' Keys become column names as text; each value becomes @p0, @p1 and so on in the
                ' dictionary's enumeration order.
                sqlstring += item.Key & "=@p" & paramIndex & ","
                nowcomd.Parameters.AddWithValue("@p" & paramIndex, If(item.Value, ""))
                paramIndex += 1
            Next
            sqlstring = sqlstring.Substring(0, sqlstring.Length - 1)
            ' ifwhere is appended verbatim: {"name":"x","age":"5"} with "where id=3" gives "update
            ' T set  name=@p0,age=@p1 where id=3", and an empty ifwhere updates every row.
            sqlstring = "update " & tablename & " set  " & sqlstring & " " & ifwhere

            nowcomd.CommandText = sqlstring
            nowcomd.Connection = nowconn
            Dim intRows As Integer = nowcomd.ExecuteNonQuery()
            If intRows > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If nowconn.State = ConnectionState.Open Then
                nowconn.Close()
            End If
            MsgBox(ex.Message)
        Finally
            ' Disposes the connection on every path, including the Returns inside Try.
            nowconn.Dispose()
        End Try
    End Function
    Public Function sqlcmd_Scalar(ByVal sqlcomd As String, Optional ByVal devale As String = "") As String
        Dim nowconn As New SqlClient.SqlConnection(Me.default_connectionstring)
        Dim nowcmd As New SqlClient.SqlCommand(sqlcomd, nowconn)
        Try
            nowconn.Open()
            Dim rows = nowcmd.ExecuteScalar
            ' A NULL first cell returns the default; any other value is converted with CStr.
            If IsDBNull(rows) Then
                Return devale
            End If
            Return CStr(rows)
        Catch ex As Exception
            If nowconn.State = ConnectionState.Open Then nowconn.Close()
            MsgBox(ex.Message)
        Finally
            nowconn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The caller owns the open reader; closing it closes its connection.
    ''' </summary>
    Public Function getred(ByVal sqlcomd As String) As SqlClient.SqlDataReader
        Dim nowconn As New SqlClient.SqlConnection(Me.default_connectionstring)
        ' Using disposes only the command; the connection stays open under the reader and closes
        ' when the reader does.
        Using SQLCMD As New SqlClient.SqlCommand(sqlcomd, nowconn)
            Try
                nowconn.Open()
                Return SQLCMD.ExecuteReader(CommandBehavior.CloseConnection)
            Catch ex As Exception
                If nowconn.State = ConnectionState.Open Then nowconn.Close()
                MsgBox("mk_" & ex.Message)
                ' On failure the caller receives Nothing and must check for it before reading.
                Exit Function
            End Try
        End Using

    End Function
    Public Function Get_Table_Apd(ByVal sqlcomd As String) As System.Data.DataTable
        Dim sqlapd As New System.Data.SqlClient.SqlDataAdapter(sqlcomd, Me.default_connectionstring)
        Dim nowdt As New DataTable
        Try
            ' Fill opens and closes the connection itself, so none is managed here; after an error
            ' the function returns Nothing.
            sqlapd.Fill(nowdt)
            Return nowdt
        Catch ex As Exception
            MsgBox("lh_a4:" & ex.Message)
            Exit Function
        End Try
    End Function
    Public Function update_table_apd(ByVal sqlcmd As String, ByVal nowdatatable As DataTable) As Integer
        Using nowconn As New SqlClient.SqlConnection(Me.default_connectionstring)
            Dim Apd As New SqlClient.SqlDataAdapter()
            Apd.SelectCommand = New SqlClient.SqlCommand(sqlcmd, nowconn)
            ' The builder attaches to Apd and generates INSERT, UPDATE and DELETE commands from
            ' the select text when Update runs, so it must exist before that call and the select
            ' must return the table's key column. Update opens the connection itself and returns
            ' the number of rows changed.
            Dim commandBuilder = New SqlClient.SqlCommandBuilder(Apd)
            Return Apd.Update(nowdatatable)
        End Using
    End Function
    Public Function isDatabaseConnection(Optional ByVal databasename As String = "") As Boolean
        Dim connectionString As String = Me.default_connectionstring
        Dim is_db_connection As Boolean = Not String.IsNullOrEmpty(databasename)
        If is_db_connection Then
            connectionString = connectionString.Replace(default_databasename, databasename)
        Else
            connectionString = connectionString.Replace(default_databasename, "master")
        End If
        ' Checked after the replacement, which leaves an empty string empty.
        If String.IsNullOrEmpty(Me.default_connectionstring) Then
            Return False
        End If
        Using nowconn As New SqlClient.SqlConnection(connectionString)
            Try
                nowconn.Open()
                If nowconn.State = ConnectionState.Open Then
                    Return True
                Else
                    nowconn.Close()
                End If

            Catch ex As Exception
                If nowconn.State = ConnectionState.Open Then
                    nowconn.Close()
                End If
                Return False
            End Try
            Return False
        End Using
    End Function
    Public Function isDatabaseExists(ByVal databasename As String) As Boolean
        Dim connectionString As String = Me.default_connectionstring

        ' sysdatabases is read through master, whatever database the connection string names.
        connectionString = connectionString.Replace(default_databasename, "master")

        Using nowconn As New SqlClient.SqlConnection(connectionString)
            Try
                nowconn.Open()
                Dim Sqlcmm = "select * From master.dbo.sysdatabases where name=@name "
                Dim SqlCMD As New SqlClient.SqlCommand(Sqlcmm, nowconn)
                SqlCMD.Parameters.AddWithValue("@name", If(databasename, ""))
                Dim sqlreder = SqlCMD.ExecuteReader()
                ' HasRows is true when a row of sysdatabases has exactly this name.
                If sqlreder.HasRows Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                If nowconn.State = ConnectionState.Open Then
                    nowconn.Close()
                End If
                Return False
            End Try
        End Using
    End Function
    Public Function GetServerInfo() As System.Data.DataTable
        Dim instance As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
        ' One row per SQL Server instance that answers the network enumeration, with columns such
        ' as ServerName and InstanceName; the list depends on the network.
        Dim Table As System.Data.DataTable = instance.GetDataSources()
        Return Table
    End Function
    Public Function Database_分离(ByVal databasename As String) As Boolean
        ' A database that is already absent counts as detached.
        If isDatabaseExists(databasename) = False Then Return True
        ' Offline with ROLLBACK IMMEDIATE ends other sessions' open transactions so they cannot
        ' block the detach.
        Dim sqls As String = "alter database " & QuoteDatabaseName(databasename) & " set offline with ROLLBACK IMMEDIATE" & vbCrLf
        sqls = sqls & "EXEC sp_detach_db N'" & Replace(databasename, "'", "''") & "'" & vbCrLf
        ' Runs on master, since the database being detached cannot be the current one; success is
        ' read from sysdatabases afterwards.
        sqlcmd(sqls, "master")
        If isDatabaseExists(databasename) = False Then Return True
        Return False
    End Function
    Public Function Database_附加(ByVal databasename As String, ByVal MDF_fielname As String) As Boolean
        Dim sql As String = ""
        ' The name is bracket-quoted and single quotes in the path are doubled, so O'Brien.mdf
        ' becomes 'O''Brien.mdf' inside the statement.
        sql = sql & "CREATE DATABASE " & QuoteDatabaseName(databasename) & " ON (FILENAME ='" & Replace(MDF_fielname, "'", "''") & "') FOR ATTACH"
        sqlcmd(sql, "master")
        Console.WriteLine(sql)
        If isDatabaseExists(databasename) Then Return True
        Return False
    End Function
    Public Function Database_备份(ByVal databasename As String, ByVal filename As String) As Boolean
        Dim sqls As String = "backup database " & QuoteDatabaseName(databasename) & "  to disk= '" & Replace(filename, "'", "''") & "'"
        ' No database name is passed, so this runs on the default connection string; File.Exists
        ' then checks the path as seen from the machine running this code.
        sqlcmd(sqls)
        If System.IO.File.Exists(filename) Then Return True
        Return False
    End Function
    Public Function Database_还原(ByVal bak_filename As String, ByVal databasename As String, Optional ByVal savedir As String = "") As Boolean
        Dim sql As String = ""
        Dim log_filename As String, mdf_filname As String
        If String.IsNullOrEmpty(savedir) Then
            sql = sql & "RESTORE DATABASE " & QuoteDatabaseName(databasename) & " FROM DISK = '" & Replace(bak_filename, "'", "''") & "'"
        Else
            ' savedir is joined directly, so it needs a trailing separator: "D:\data\" and "Shop"
            ' give D:\data\Shop.mdf and D:\data\Shop_log.ldf.
            mdf_filname = savedir & databasename & ".mdf"
            log_filename = savedir & databasename & "_log.ldf"
            ' MOVE takes databasename and databasename_log as the logical file names inside the
            ' backup, so this branch needs a backup whose logical names follow that pattern.
            sql = sql & "RESTORE DATABASE " & QuoteDatabaseName(databasename) & " FROM DISK = '" & Replace(bak_filename, "'", "''") & "' WITH MOVE '" & Replace(databasename, "'", "''") & "' TO '" & Replace(mdf_filname, "'", "''") & "', MOVE '" & Replace(databasename, "'", "''") & "_log' TO '" & Replace(log_filename, "'", "''") & "'"
            Console.WriteLine(sql)
        End If

        sqlcmd(sql, "master")
        If isDatabaseExists(databasename) Then Return True
        Return False
    End Function
    Private Shared Function QuoteDatabaseName(ByVal name As String) As String
        ' Doubles any closing bracket so the name stays one identifier: "a]b" becomes "[a]]b]",
        ' and Nothing becomes "[]".
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function
End Class
End Namespace
