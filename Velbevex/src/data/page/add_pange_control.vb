' Adds a paging bar (refresh, previous, next, jump box and page label) to a FlowLayoutPanel and
' drives it from a data_page_source. Each action asks the source for a page's DataTable and
' assigns it through reflection to the display control's DataSource property. When that control is
' a DataGridView, the selected row and scroll position are recorded before each page change and
' reapplied after binding. This keeps the same on-screen position across pages. The first page is
' loaded in the constructor.
Imports System.Text.RegularExpressions
Namespace data.page
    ''' <summary>
    ''' 分页显示控件
    ''' </summary>
    ''' <remarks></remarks>
    Public Class add_pange_control
        Private _page_source As data_page_source
        Private _ShowControl As Control
        Private _button_refurbish As Button = New Button
        Private _button_nextpage As Button = New Button
        Private _button_perpage As Button = New Button
        Private _button_coustpage As Button = New Button
        Private _textbox_pageindex As TextBox = New TextBox
        Private _label_pageinfo As Label = New Label
        ''' <summary>
        ''' Both indices are positions within the displayed page, not identifiers of data rows.
        ''' </summary>
        Private _row_selected_index As Integer = 0
        Private _first_row_index As Integer = 0

        Public Sub New(ByVal floyLayoutPanel As FlowLayoutPanel, ByVal page_source As data_page_source, ByVal Showcontrol As Control)
            _page_source = page_source
            _ShowControl = Showcontrol
            _button_refurbish.Text = "刷新"
            _button_nextpage.Text = "下一页"
            _button_perpage.Text = "上一页"
            _button_coustpage.Text = "跳到"

            _textbox_pageindex.Text = 0
            _textbox_pageindex.TextAlign = HorizontalAlignment.Center
            ' At most eight digits keep the CInt conversions below within Integer range.
            _textbox_pageindex.MaxLength = 8
            _textbox_pageindex.Size = _button_refurbish.Size


            _label_pageinfo.Text = "页 0/0 共页"
            _label_pageinfo.AutoSize = False
            _label_pageinfo.TextAlign = ContentAlignment.MiddleCenter
            _label_pageinfo.Size = New System.Drawing.Size(_button_refurbish.Size.Width * 2, _button_refurbish.Size.Height)
            _label_pageinfo.Padding = _button_refurbish.Padding
            _label_pageinfo.Margin = _button_refurbish.Margin

            floyLayoutPanel.Controls.Add(_button_refurbish)
            floyLayoutPanel.Controls.Add(_label_pageinfo)
            floyLayoutPanel.Controls.Add(_button_perpage)
            floyLayoutPanel.Controls.Add(_button_nextpage)
            floyLayoutPanel.Controls.Add(_textbox_pageindex)
            floyLayoutPanel.Controls.Add(_button_coustpage)
            AddHandler _button_refurbish.Click, AddressOf button_refurbish_click
            AddHandler _button_perpage.Click, AddressOf button_per_click
            AddHandler _button_nextpage.Click, AddressOf button_next_click
            AddHandler _button_coustpage.Click, AddressOf button_coust_click
            AddHandler _textbox_pageindex.TextChanged, AddressOf text_changed
            ' Any control works if it has a public writable DataSource property; without one,
            ' GetProperty returns Nothing and the constructor throws.
            _ShowControl.GetType().GetProperty("DataSource").SetValue(_ShowControl, _page_source.GetData(), Nothing)
            showcount()

        End Sub
        Private Sub button_refurbish_click(ByVal sender As Object, ByVal e As System.EventArgs)
            record_selecte_index()
            _ShowControl.GetType().GetProperty("DataSource").SetValue(_ShowControl, _page_source.GetData(), Nothing)
            showcount()

        End Sub
        Private Sub button_per_click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' page_index is a String and is compared numerically. With zero rows it is "0", so
            ' this check passes and the source returns Nothing, which clears the control.
            If _page_source.page_index = 1 Then Exit Sub
            record_selecte_index()
            _ShowControl.GetType().GetProperty("DataSource").SetValue(_ShowControl, _page_source.GetPreData(), Nothing)
            showcount()

        End Sub
        Private Sub button_next_click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' With zero rows both values are 0, so next does nothing.
            If _page_source.page_index >= _page_source.page_count Then Exit Sub
            record_selecte_index()
            _ShowControl.GetType().GetProperty("DataSource").SetValue(_ShowControl, _page_source.GetNextData(), Nothing)
            showcount()

        End Sub
        Private Sub button_coust_click(ByVal sender As Object, ByVal e As System.EventArgs)
            If String.IsNullOrWhiteSpace(_textbox_pageindex.Text) Then Exit Sub
            ' Clamps the typed page: with 5 pages, 9 becomes "5" and 0 becomes "1".
            If CInt(_textbox_pageindex.Text) > _page_source.page_count Then

                _textbox_pageindex.Text = _page_source.page_count.ToString
            End If
            If CInt(_textbox_pageindex.Text) < 1 Then _textbox_pageindex.Text = "1"
            ' Jumping to the page already shown skips the reload and keeps the current selection.
            If _page_source.page_index = CInt(_textbox_pageindex.Text) Then Exit Sub
            record_selecte_index()
            _ShowControl.GetType().GetProperty("DataSource").SetValue(_ShowControl, _page_source.GetCoustData(_textbox_pageindex.Text), Nothing)
            showcount()

        End Sub
        Private Sub text_changed(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim Regex As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\d*")
            ' A pattern that allows zero digits still matches at the first character, so only
            ' leading digits survive: "12a3" becomes "12" and "a12" becomes empty.
            _textbox_pageindex.Text = Regex.Match(_textbox_pageindex.Text).Value

        End Sub
        Public Sub showcount()
            _label_pageinfo.Text = "页 " & _page_source.page_index.ToString & "/" & _page_source.page_count.ToString & " 共页"
            restore_selected()

        End Sub

        Public Sub record_selecte_index()
            ' The check matches the DataGridView type exactly, so subclasses of it are not
            ' recorded or restored.
            If _ShowControl.GetType Is GetType(DataGridView) Then
                Dim grid As DataGridView = _ShowControl
                ' With no selected row, the previously recorded indices are kept.
                If grid.SelectedRows.Count > 0 Then
                    _row_selected_index = grid.SelectedRows.Item(0).Index()
                    _first_row_index = grid.FirstDisplayedScrollingRowIndex
                End If


            End If

        End Sub
        Public Sub restore_selected()
            If _ShowControl.GetType Is GetType(DataGridView) Then
                Dim grid As DataGridView = _ShowControl
                ' Restores only when both recorded indices exist on the new page. Otherwise the
                ' last row is selected and the scroll is left alone; for example, row 15 on a
                ' 10-row page selects row 9.
                If (grid.Rows.Count - 1 >= _row_selected_index And grid.Rows.Count - 1 >= _first_row_index) Then
                    grid.Rows(_row_selected_index).Selected = True
                    grid.FirstDisplayedScrollingRowIndex = _first_row_index
                Else
                    If grid.Rows.Count > 0 Then grid.Rows(grid.Rows.Count - 1).Selected = True
                End If

            End If

        End Sub

    End Class

End Namespace
