' Pages the result of a SELECT statement for display. The constructor counts the rows of the
' wrapped query to fix the page count and starts at page 1, or at page 0 when there are no rows.
' The navigation methods move the 1-based index within range, and Data reads that page with a
' ROW_NUMBER query. The wrapped query must expose an id column and be valid as a derived table.
Namespace data.page
    ''' <summary>
    '''分页数据源 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class data_page_source
        Private _page_count As Integer = 0
        Private _page_index As Integer = 1
        Private _sqlcmd As sql
        Private _default_connectionstring As String
        Private _sqlselectstring As String
        Private _page_size As Integer
        Private _row_count As Long

        Public Sub New(ByVal connectionstring As String, ByVal sqlselectstring As String, ByVal page_size As Integer)
            _default_connectionstring = connectionstring
            _sqlselectstring = sqlselectstring
            _page_size = page_size
            _sqlcmd = New sql(connectionstring, "")
            ' Counting through a derived table works for any select; "0" is the fallback result
            ' passed to the scalar call.
            Dim number As Long = _sqlcmd.sqlcmd_Scalar("select count(*) from (" & sqlselectstring & ") a", "0")
            _row_count = number
            If number = 0 Then
                _page_count = 0
                _page_index = 0

            Else

                ' Long divided by Integer gives a Double, and assigning it to Long rounds to even.
                ' The next line then rounds up any remainder: 25 rows at size 10 gives 2.5,
                ' rounded to 2, and then 3; 27 rows gives 2.7, rounded to 3, and stays 3.
                Dim count As Long = number / page_size
                If count * page_size < number Then count = count + 1
                _page_count = count
                _page_index = 1

            End If

        End Sub

        Public ReadOnly Property page_count() As Long
            Get
                Return _page_count
            End Get

        End Property
        ''' <summary>
        ''' Exposed as a String although stored as Integer; callers compare it through implicit
        ''' conversion.
        ''' </summary>
        Public ReadOnly Property page_index() As String
            Get
                Return _page_index
            End Get
        End Property

        ''' <summary>
        '''默认数据库连接字符串
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property default_connectionstring() As String
            Get
                Return _default_connectionstring
            End Get
        End Property
        ''' <summary>
        '''查询语句
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property SqlSelectString() As String
            Get
                Return _sqlselectstring
            End Get
        End Property
        ''' <summary>
        ''' 页面大小
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property page_size() As String
            Get
                Return _page_size
            End Get
            Set(ByVal value As String)
                _page_size = value
                ' Recomputes with Ceiling (25 rows at size 10 gives 3) and pulls the current page
                ' back if it now lies past the end.
                _page_count = System.Math.Ceiling(_row_count / _page_size)
                If _page_index > _page_count Then _page_index = _page_count
            End Set
        End Property


        Public Function GetData() As DataTable
            Return Data()
        End Function
        Public Function GetNextData() As DataTable
            ' Zero-row state: no query is run and Nothing is returned.
            If _page_index = 0 Then Return Nothing
            If _page_index < _page_count Then _page_index = _page_index + 1
            Return Data()
        End Function
        Public Function GetPreData() As DataTable
            If _page_index = 0 Then Return Nothing
            If _page_index <> 1 Then _page_index = _page_index - 1
            Return Data()
        End Function
        Public Function GetCoustData(ByVal page_index As Integer) As DataTable
            If _page_index = 0 Then Return Nothing
            If page_index > 0 And page_index <= page_count Then _page_index = page_index
            Return Data()
        End Function
        Private Function Data() As DataTable
            Dim sqlcmd As String = ""

            ' The last row number of the current page: page 3 at size 10 gives 30.
            Dim start_row As Integer = _page_index * _page_size

            sqlcmd = "select top " & New String(page_size) & " * from (select top " & _
            _page_size.ToString & " * from (select top  " & start_row.ToString & _
            " *  from (" & SqlSelectString & ") a order by id asc) b order by id desc) c order by id asc"

            ' The rows are numbered by id, the first start_row of them are taken, and those
            ' numbered above start_row minus page size are kept. Page 3 at size 10 therefore
            ' returns rows 21 to 30.
            sqlcmd = " select top " & New String(page_size) & " * from (select top " & _
                start_row.ToString & " *, row_number() OVER(ORDER BY id asc) AS paging_row_number from (" & SqlSelectString & ") a) b where b.paging_row_number>" & _
                (start_row - _page_size).ToString
            Dim dt As DataTable = _sqlcmd.ReadTable(sqlcmd)
            ' Drops the helper numbering column so bound controls do not show it; this is skipped
            ' when the result has no columns.
            If (dt.Columns.Count > 0) Then
                dt.Columns.Remove("paging_row_number")
            End If
            Return dt

        End Function

    End Class


End Namespace
