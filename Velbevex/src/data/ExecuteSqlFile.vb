' Runs SQL Server scripts made of GO-separated batches, using one shared connection whose string
' is built once from ServerConfig.xml in the application folder. ConString builds and caches the
' string, and MyConnection creates the SqlConnection from it on first use. Both ExecuteSqlFile
' overloads split text into batches line by line. The batches then go to ExecuteCommand, which
' runs them in one transaction, or ExecuteCommand2, which runs them without one. Each execution
' opens the shared connection and closes it in Finally, so executions must not overlap.
Imports System.Xml

Namespace data
Public Class ExecuteSqlFile

    Public Shared default_connectionstring As String = ""
    Public Shared Con As SqlClient.SqlConnection
    Public Shared ReadOnly Property ConString() As String
        Get

            ' An empty cached string means not built yet. When the config file is missing, the
            ' empty string is returned uncached, so the next read checks the file again.
            If default_connectionstring = "" Then
                Try
                    '如果没有找到配置文件，则返回
                    If Not IO.File.Exists(Application.StartupPath + "\ServerConfig.xml") Then
                        Return default_connectionstring
                    End If
                    Dim xmlDoc As New XmlDocument
                    ' With no resolver, the loader does not fetch external DTDs or entities
                    ' referenced by the config file.
                    xmlDoc.XmlResolver = Nothing
                    xmlDoc.Load(Application.StartupPath + "\ServerConfig.xml")

                    ' SelectSingleNode returns Nothing for a missing element, so any absent
                    ' element raises an exception here, which is rethrown to the caller.
                    Dim id As String = xmlDoc.SelectSingleNode("ServerConfig/UserId").InnerText
                    Dim pwd As String = xmlDoc.SelectSingleNode("ServerConfig/PassWord").InnerText
                    Dim server As String = xmlDoc.SelectSingleNode("ServerConfig/ServerName").InnerText
                    Dim database As String = xmlDoc.SelectSingleNode("ServerConfig/DataBase").InnerText
                    default_connectionstring = "server = " & server & ";uid = " & id & ";pwd = " & pwd & ";database = " & database

                Catch ex As Exception
                    Throw ex
                End Try
            End If
            Return default_connectionstring
        End Get
    End Property
    Public Shared ReadOnly Property MyConnection() As SqlClient.SqlConnection
        Get
            ' The connection is created once from the string current at that moment, so later
            ' changes to default_connectionstring do not reach an existing Con.
            If (Con Is Nothing) Then
                Con = New SqlClient.SqlConnection(ConString)
            End If
            Return Con

        End Get
    End Property
    ''' <summary>
    ''' 执行当前目录的sqlfile文件　
    ''' </summary>
    ''' <param name="varFileName">文件名</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteSqlFile(ByVal varFileName As String) As Boolean
        ' A missing file returns False before the database is touched.
        If (System.IO.File.Exists(varFileName) = False) Then
            Return False
        End If
        Dim objStreamReader As IO.StreamReader
        objStreamReader = IO.File.OpenText(varFileName)
        Dim sqlList As ArrayList = New ArrayList()
        Dim singleSqlCommand As String = ""
        Dim lineInfo As String = ""
        ' Blank lines are skipped and other lines are appended with CRLF. A batch is queued only
        ' when a line equal to "GO" (exact case, no spaces) is reached, so text after the last GO
        ' line is not queued. Example: "create table t(a int)", "GO", "insert ...", "GO" gives two
        ' batches.
        Do While objStreamReader.Peek > -1
            lineInfo = objStreamReader.ReadLine
            If (lineInfo = "") Then
                'Do Nothing
            ElseIf (lineInfo <> "GO") Then '还没有读到一个GO
                singleSqlCommand = singleSqlCommand + lineInfo
                singleSqlCommand += vbCrLf
            Else
                sqlList.Add(singleSqlCommand)
                singleSqlCommand = ""
            End If
        Loop
        objStreamReader.Close()
        ' Any failure while executing, including a rollback, turns into False with no message.
        Try
            ExecuteCommand(sqlList)
        Catch
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 执行路径文件　
    ''' </summary>
    ''' <param name="sqlcmdstring">文件内容SQL语句</param>
    ''' <param name="ls">1.独立事务执行 2.单独执行</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteSqlFile(ByVal sqlcmdstring As String, Optional ByVal ls As Integer = 1) As Boolean
        ' The text is written to a temp file so the same line-reading split can be used; the file
        ' is deleted once read.
        Dim varFileName As String = My.Computer.FileSystem.GetTempFileName
        IO.File.WriteAllText(varFileName, sqlcmdstring)
        Dim objStreamReader As IO.StreamReader
        objStreamReader = IO.File.OpenText(varFileName)
        Dim sqlList As ArrayList = New ArrayList()
        Dim singleSqlCommand As String = ""
        Dim lineInfo As String = ""
        Do While objStreamReader.Peek > -1
            lineInfo = objStreamReader.ReadLine
            If (lineInfo = "") Then
                'Do Nothing
            ElseIf (lineInfo <> "GO") Then '还没有读到一个GO
                singleSqlCommand = singleSqlCommand + lineInfo
                singleSqlCommand += vbCrLf
            Else
                sqlList.Add(singleSqlCommand)
                singleSqlCommand = ""
            End If
        Loop
        objStreamReader.Close()
        Try
            IO.File.Delete(varFileName)
            Console.WriteLine(sqlList.ToString)
            ' A value of ls other than 1 or 2 executes nothing and still returns True.
            If ls = 1 Then
                ExecuteCommand(sqlList)
            ElseIf ls = 2 Then
                ExecuteCommand2(sqlList)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Private Shared Sub ExecuteCommand(ByVal varSqlList As ArrayList)
        MyConnection.Open()
        ' All batches share one transaction, so a failing batch rolls back every batch already run
        ' before the exception is rethrown.
        Dim sqlTran As SqlClient.SqlTransaction = MyConnection.BeginTransaction
        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand
        command.Connection = MyConnection
        command.Transaction = sqlTran
        Try
            For Each singleCommand As String In varSqlList
                command.CommandText = singleCommand
                command.ExecuteNonQuery()
            Next
            sqlTran.Commit()
        Catch ex As Exception
            sqlTran.Rollback()
            Throw ex
        Finally
            ' Closing here leaves the shared connection closed, which the next Open requires.
            MyConnection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' 本方法无事务处理
    ''' </summary>
    ''' <param name="varSqlList"></param>
    ''' <remarks></remarks>
    Private Shared Sub ExecuteCommand2(ByVal varSqlList As ArrayList)
        ' Without a transaction, batches that ran before a failure stay applied.
        MyConnection.Open()
        Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand
        command.Connection = MyConnection
        Try
            For Each singleCommand As String In varSqlList
                command.CommandText = singleCommand
                command.ExecuteNonQuery()
            Next
        Catch ex As Exception
            Throw ex
        Finally
            MyConnection.Close()
        End Try
    End Sub
End Class
End Namespace
