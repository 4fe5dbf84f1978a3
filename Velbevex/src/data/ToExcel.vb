' Exports a DataGridView or a DataTable as tab-separated UTF-16 text under an .xls name. Grid
' exports go through WriteGrid, either to a given path when the grid has rows or to a path picked
' in a save dialog; the DataTable overload repeats the same writing inline. Each file has one
' header line and one line per row, and each value is followed by a tab.
Imports Microsoft.VisualBasic

Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.Win32.Registry
Imports Microsoft.Win32
Namespace data
Public Class ToExcel
    Public Shared Sub form_DataGridviewToExcel(ByVal DataGridView As DataGridView, ByVal filename As String)
        ' When there are no rows, nothing is written and any existing file at filename is kept.
        If DataGridView.Rows.Count > 0 Then
            WriteGrid(DataGridView, filename)
        End If
    End Sub
    Public Shared Sub DataToExcel(ByVal m_DataView As DataGridView)
        Dim SFD As New SaveFileDialog()
        SFD.Title = "保存EXECL文件"
        SFD.Filter = "EXECL文件(*.xls) |*.xls |所有文件(*.*) |*.*"
        SFD.FilterIndex = 1
        SFD.DefaultExt = ".xls"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            WriteGrid(m_DataView, SFD.FileName)
            MsgBox("保存EXCEL成功", , "提示")
        End If
    End Sub
    ''' <summary>
    ''' Writes the visible columns of the grid to strName, as the class comment gives the format.
    ''' </summary>
    Private Shared Sub WriteGrid(ByVal m_DataView As DataGridView, ByVal strName As String)
        ' Deleting first matters because FileMode.OpenOrCreate does not truncate, so a shorter
        ' export written over an old file would leave the old file's tail bytes in place.
        If File.Exists(strName) Then
            File.Delete(strName)
        End If

        Dim strLine As String = ""
        Dim fs As New FileStream(strName, FileMode.OpenOrCreate, FileAccess.Write)
        ' Encoding.Unicode writes UTF-16 little-endian with a byte order mark at the start of the
        ' file.
        Dim sw As New StreamWriter(fs, Encoding.Unicode)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer ''代表第几行
        Dim str As String

        For i = 0 To m_DataView.Columns.Count - 1
            ' Hidden columns are skipped in both the header and the rows, so header and values
            ' stay aligned.
            If m_DataView.Columns(i).Visible Then
                strLine &= m_DataView.Columns(i).HeaderText.ToString & vbTab

            End If

        Next

        sw.WriteLine(strLine)
        strLine = ""
        ' Rows.Count includes the new-row placeholder when the grid allows adding rows; its cells
        ' are Nothing and are written as spaces.
        For k = 0 To m_DataView.Rows.Count - 1
            ' Column 0 gets the same line break and tab replacement as the columns below.
            If m_DataView.Columns(0).Visible Then
                If m_DataView.Rows(k).Cells(0).Value Is Nothing Then
                    strLine &= " " & vbTab
                Else
                    strLine &= m_DataView.Rows(k).Cells(0).Value.ToString.Replace(vbCrLf, " ").Replace(vbTab, " ") & vbTab
                End If
            End If


            For j = 1 To m_DataView.Columns.Count - 1
                If m_DataView.Columns(j).Visible Then
                    If m_DataView.Rows(k).Cells(j).Value Is Nothing Then
                        strLine &= " " & vbTab
                    Else
                        str = m_DataView.Rows(k).Cells(j).Value.ToString
                        ' Line breaks and tabs become spaces so that a value cannot split its row
                        ' or shift later columns; a lone LF is not replaced.
                        If str.IndexOf(vbCrLf) >= 0 Then
                            str = str.Replace(vbCrLf, " ")
                        End If
                        If str.IndexOf(vbTab) >= 0 Then
                            str = str.Replace(vbTab, " ")
                        End If

                        strLine &= str & vbTab
                    End If
                End If

            Next


            sw.WriteLine(strLine)
            strLine = ""
        Next
        sw.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Unlike the grid overload, this one is an instance method, so callers need a ToExcel object.
    ''' </summary>
    Public Sub DataToExcel(ByVal m_DataTable As DataTable)
        Dim SFD As New SaveFileDialog()
        SFD.Title = "保存EXECL文件"
        SFD.Filter = "EXECL文件(*.xls) |*.xls |所有文件(*.*) |*.*"
        SFD.FilterIndex = 1
        SFD.DefaultExt = ".xls"
        If SFD.ShowDialog = Windows.Forms.DialogResult.OK Then
            Dim strName As String = SFD.FileName
            If File.Exists(strName) Then
                File.Delete(strName)
            End If

            Dim strLine As String = ""
            Dim fs As New FileStream(strName, FileMode.OpenOrCreate, FileAccess.Write)
            Dim sw As New StreamWriter(fs, Encoding.Unicode)
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer ''代表第几行
            Dim str As String

            For i = 0 To m_DataTable.Columns.Count - 1
                ' Caption falls back to ColumnName when no caption is set, and every column is
                ' written because DataTable columns carry no visibility setting.
                strLine &= m_DataTable.Columns(i).Caption.ToString & vbTab
            Next
            sw.WriteLine(strLine)
            strLine = ""
            For k = 0 To m_DataTable.Rows.Count - 1
                For j = 0 To m_DataTable.Columns.Count - 1
                    ' Database nulls arrive as DBNull rather than Nothing, and DBNull.ToString is
                    ' empty, so they are written as empty cells rather than a single space.
                    If m_DataTable.Rows(k).ItemArray(j) Is Nothing Then
                        strLine &= " " & vbTab
                    Else
                        str = m_DataTable.Rows(k).ItemArray(j).ToString
                        If str.IndexOf(vbCrLf) >= 0 Then
                            str = str.Replace(vbCrLf, " ")
                        End If
                        If str.IndexOf(vbTab) >= 0 Then
                            str = str.Replace(vbTab, " ")
                        End If

                        strLine &= str & vbTab
                    End If
                Next
                sw.WriteLine(strLine)
                strLine = ""
            Next

            sw.Close()
            fs.Close()
            MsgBox("保存EXCEL成功", , "提示")
        End If
    End Sub
End Class
End Namespace
