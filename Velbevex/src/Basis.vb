' Holds shared product settings and lists the SQL Server databases that count as accounting sets
' (帐套) for this version. Getzhangtaolist first runs the key check in tem, then reads every
' database from master's sysdatabases and keeps those whose name contains data_tok. For each one
' it reads Frame_SystemInfo and keeps it only if 所属版本 equals cpvcoder, ignoring case. Each match
' becomes a zt_Info built from the database row and the info row. sqlconnectionstring is read
' once, when the class is first used, from Xml_Config's "default" entry.
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports Velbevex.data
Imports Velbevex.Config

Public Class basis
    '产品名称
    Public Shared cpanme As String = "星辰通用自定财务管理系统"

    '产品版本号
    Public Shared cpvcoder As String = "v1.3"

    '产品标记(帐套名开头标记.软件库标记)
    Public Shared ReadOnly CpToke As String = "lhtyzdjxc1"
    ''' <summary>
    ''' Any database whose name contains this text anywhere, not only at the start, is probed as an
    ''' accounting set.
    ''' </summary>
    Public Shared ReadOnly data_tok As String = "lhwl_"

    'sqlserver链接字符串
    Public Shared sqlconnectionstring As String = (New Xml_Config(""))("default")

    Public Shared WindowsServiceName As String = "Lh_Service" ' Windows服务名称


    '读取数据库中 的帐套列表
    Public Shared Function Getzhangtaolist(ByVal SqlServerHelper As sql) As zt_Info()
        ' Runs before any query, so a failed key check ends the process before anything is read or
        ' returned.
        tem()
        Dim t As DataTable = SqlServerHelper.ReadTable("use master select * from [sysdatabases]")
        Dim t2 As DataTable = Nothing
        Dim ztlist(-1) As zt_Info
        For Each dr As DataRow In t.Rows
            If dr("name").ToString().IndexOf(data_tok) < 0 Then Continue For
            Try
                ' Closing brackets are doubled so the name stays inside the [ ] quoting; a
                ' database without Frame_SystemInfo throws, and the Catch skips it.
                t2 = SqlServerHelper.ReadTable("use [" & dr("name").ToString().Replace("]", "]]") & "]; select * from Frame_SystemInfo")
                If IsNothing(t2) OrElse t2.Rows.Count <= 0 Then Continue For
            Catch ex As Exception
                Continue For
            End Try

            ' Only the first info row is checked, e.g. a set marked V1.3 matches v1.3 while one
            ' marked v1.2 is left out.
            If Not t2.Rows(0)("所属版本").ToString.ToLower = cpvcoder.ToLower Then Continue For '忽略当前帐套版本不匹配的

            Dim info As New zt_Info
            ' The array grows by one per accepted set, so an empty result is a zero-length array
            ' rather than Nothing.
            ReDim Preserve ztlist(ztlist.Count)
            With info
                .帐套名称 = t2.Rows(0)("帐套名称").ToString
                .帐套版本 = t2.Rows(0)("所属版本").ToString
                .数据库名称 = dr("name").ToString
                .数据库ID = dr("dbid").ToString
                .数据库创建时间 = CDate(dr("crdate")).ToString("yyyy-MM-dd")
                .数据库文件位置 = dr("filename").ToString
                .数据库版本 = dr("version").ToString
            End With
            ztlist(ztlist.Count - 1) = info
        Next
        Return ztlist
    End Function

    '预编译防止修改软件
    Private Shared Sub tem()
        '获取公钥
        Dim selfKey As String
        Dim assCore As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(Velbevex.basis))
        selfKey = Convert.ToBase64String(assCore.GetName().GetPublicKeyToken()) & Convert.ToBase64String(assCore.GetName().GetPublicKey())

        '获取主程序公钥
        Dim callKey As String
        Dim assMain As System.Reflection.Assembly = System.Reflection.Assembly.GetCallingAssembly()
        callKey = Convert.ToBase64String(assMain.GetName().GetPublicKeyToken()) & Convert.ToBase64String(assMain.GetName().GetPublicKey())

        '获取正确的关键字
        Dim TokKey As String = "gFjeoLxYF8I=ACQAAASAAACUAAAABgIAAAAkAABSU0ExAAQAAAEAAQBj/4/aHTgSOw1QYjN13EHeQE8AoDqvIq3ezXprbYyvt/mtTtFUJ1eIJd93737n8/XSo6mKbg8WMeV/+MA8SEY5NdUvaE2wMKVVWE4XCVSYffxq4b3g5ndCIHnu5B8QaaWZkWkaypvJpYS4DH27vaxOIwZJ78h2fg+sYvMm1CswxQ=="

        ' Both this assembly and the one GetCallingAssembly reports must give exactly this
        ' token-plus-public-key string; any other value ends the process at once instead of
        ' throwing.
        If selfKey <> TokKey Or callKey <> TokKey Then
            System.Diagnostics.Process.GetCurrentProcess.Kill()
        Else
        End If

    End Sub

End Class

'通用的 帐套实体类
<Serializable()> _
Public Class zt_Info
    Public 帐套名称 As String = ""
    Public 数据库名称 As String = ""
    Public 帐套版本 As String = ""
    Public 数据库版本 As String = ""
    Public 数据库创建时间 As String = ""
    Public 数据库文件位置 As String = ""
    Public 数据库ID As String = ""
End Class

<Serializable()> _
Public Class P_Info '初始信息类
    Public SqlServerConnectionString As String = ""
    Public IsVerificationRegister As Boolean = False
End Class
