' Runs statements against a password-protected Jet OLE DB (Access) file through a shared
' connection string. Setconnection or connectioninfo must set that string before the methods that
' use it. Each method opens its own connection and closes it before returning, except the reader
' methods, which pass the open connection to the returned reader. Failures become False, a default
' value or Nothing; several methods also show the error in a message box with a short prefix. The
' overloads taking a file name and password build their own string from the template and ignore
' the shared one.
Imports System.Data.OleDb

Namespace data
Public Class lholedb
    ''' <summary>
    ''' Template: {0} is the database file path and {1} is the database password.
    ''' </summary>
    Private Shared connstring As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}; Jet OLEDB:Database Password={1};"
    ''' <summary>
    ''' Starts as the unfilled template, so calls made before Setconnection or connectioninfo
    ''' connect with the placeholders as written.
    ''' </summary>
    Private Shared ls_connstring As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}; Jet OLEDB:Database Password={1};"
    Public Shared Sub Setconnection(ByVal datafilename As String, ByVal passwrod As String)
        ls_connstring = String.Format(connstring, datafilename, passwrod)
    End Sub
    Public Shared Property connectioninfo() As String
        Get
            Return ls_connstring
        End Get
        Set(ByVal value As String)
            ' Replaces the whole string, bypassing the template, so any OLE DB connection string
            ' can be used.
            ls_connstring = value
        End Set
    End Property
    ''' <summary>
    ''' 控制的ＳＱＬ语句
    ''' </summary>
    ''' <param name="sqlcomd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function cmd(ByVal sqlcomd As String) As Boolean
        Dim conn As New OleDbConnection(ls_connstring)
        Dim com As New OleDbCommand(sqlcomd, conn)
        Try
            conn.Open()
            ' True only when the affected row count is positive. An update that matches no rows
            ' returns False, the same as an error.
            Dim Flag As Boolean = com.ExecuteNonQuery() > 0
            If (Flag = True) Then
                conn.Close()
                Return True

            End If
            conn.Close()
            Return False

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
            Return False

        End Try

    End Function
    ''' <summary>
    ''' 执行查询语句返回是否有记录
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function cmd_HasRows(ByVal sqlselectcomd As String) As Boolean
        Dim conn As New OleDbConnection(ls_connstring)
        Dim com As New OleDbCommand(sqlselectcomd, conn)
        Try
            conn.Open()
            Dim reader As OleDbDataReader = com.ExecuteReader
            Dim Flag As Boolean = False
            If (IsNothing(reader) = True) Then GoTo close_reader

            ' HasRows reports whether the query produced any row, without reading one.
            Flag = reader.HasRows()
close_reader: reader.Close()
            conn.Close()
            Return Flag

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If

            Return False
        End Try

    End Function

    Public Shared Function cmd_Scalar(ByVal sqlcomd As String, Optional ByVal devalue As String = "") As String
        Dim conn As New OleDbConnection(ls_connstring)
        Dim com As New OleDbCommand(sqlcomd, conn)
        Try
            conn.Open()
            ' The result is converted to String implicitly. When the query returns no rows,
            ' Nothing is returned rather than devalue, while a database NULL fails conversion and
            ' yields devalue.
            Dim str As String = com.ExecuteScalar()
            conn.Close()
            Return str
        Catch ex As Exception
            Return devalue
        Finally
            ' Runs on every path; closing an already closed connection has no effect.
            conn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing on failure. On success the open connection stays with the reader, and
    ''' closing the reader closes it.
    ''' </summary>
    Public Shared Function GetDataReader(ByVal sqlcomd As String) As OleDbDataReader
        Dim conn As New OleDbConnection(ls_connstring)
        Dim com As New OleDbCommand(sqlcomd, conn)
        Dim reader As OleDbDataReader = Nothing
        Try
            conn.Open()
            reader = com.ExecuteReader(CommandBehavior.CloseConnection)
            Return reader

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' Same as the single-argument overload, but connects with the given file and password. On
    ''' failure it shows the error prefixed "AQ_" and returns Nothing.
    ''' </summary>
    Public Shared Function GetDataReader(ByVal datafilename As String, ByVal passwrod As String, ByVal sqlcomd As String) As OleDbDataReader
        Dim conn As New OleDbConnection(String.Format(connstring, datafilename, passwrod))
        Dim com As New OleDbCommand(sqlcomd, conn)
        Dim reader As OleDbDataReader = Nothing
        Try
            conn.Open()
            reader = com.ExecuteReader(CommandBehavior.CloseConnection)
            Return reader

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
            MsgBox("AQ_" & ex.Message)

        End Try
        Return reader
    End Function
    ''' <summary>
    ''' Runs any non-query statement. On an exception it shows the error prefixed "AB_" and leaves
    ''' the function without a Return, so the Boolean default False is returned.
    ''' </summary>
    Public Shared Function InsertData(ByVal sqlcmd As String) As Boolean
        Dim conn As New OleDbConnection(ls_connstring)
        Try
            conn.Open()
            Dim com As New OleDbCommand(sqlcmd, conn)
            Dim flag As Integer = com.ExecuteNonQuery()
            If (flag > 0) Then
                Return True

            End If
            Return False

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
            MsgBox("AB_" & ex.Message)

        Finally
            conn.Close()
        End Try

    End Function
    ''' <summary>
    ''' Builds a parameterized insert; for example, columns {"name","age"} with two values give
    ''' "insert into t(name,age) values(?,?)". Table and column names are concatenated as given,
    ''' while values are bound. An empty column or value array makes Substring(0, -1) throw, which
    ''' ends in the "AB_" message and False.
    ''' </summary>
    Public Shared Function InsertData(ByVal datafilename As String, ByVal passwrod As String, ByVal tablename As String, ByVal DataColumns() As String, ByVal DataValues() As String) As Boolean
        Dim conn As New OleDbConnection(String.Format(connstring, datafilename, passwrod))
        Try
            conn.Open()
            Dim sqlcmd As String = ""
            Dim DataColumns_string As String = ""
            For Each Column As String In DataColumns
                DataColumns_string += Column & ","
            Next
            DataColumns_string = DataColumns_string.Substring(0, DataColumns_string.Length - 1)
            Dim DataValues_string As String = ""
            For Each Value As String In DataValues
                DataValues_string += "?,"

            Next
            DataValues_string = DataValues_string.Substring(0, DataValues_string.Length - 1)
            sqlcmd = "insert into " & tablename & "(" & DataColumns_string & ") values(" & DataValues_string & ")"

            Dim com As New OleDbCommand(sqlcmd, conn)
            For Each Value As String In DataValues
                ' OLE DB binds "?" parameters by position, so values must be in the same order as
                ' the columns; a Nothing value is stored as an empty string.
                com.Parameters.AddWithValue("?", If(Value, ""))
            Next
            Dim flag As Integer = com.ExecuteNonQuery()
            If (flag > 0) Then
                Return True

            End If
            Return False

        Catch ex As Exception
            If (conn.State = ConnectionState.Open) Then
                conn.Close()
            End If
            MsgBox("AB_" & ex.Message)

        Finally
            conn.Close()
        End Try

    End Function


End Class
End Namespace
