' Sets up a DataGridView for read-only, single, full-row selection with centered cells and
' headers. It then subscribes the grid's DataSourceChanged event to a shared handler whose body is
' empty.
Namespace data.page
    Public Class othen_function
        Private Shared ls_datagridview As DataGridView

        Public Shared Sub IntDataGridview(ByVal _datagridview As DataGridView)
            ' The shared field keeps only the most recent grid passed in; each call adds a further
            ' handler to the grid it receives.
            ls_datagridview = _datagridview
            With _datagridview
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToResizeRows = False
                .MultiSelect = False
                .ReadOnly = True
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            End With
            AddHandler ls_datagridview.DataSourceChanged, AddressOf datagridview_datasourcechanged
        End Sub

        Private Shared Sub datagridview_datasourcechanged(ByVal sender As Object, ByVal e As System.EventArgs)

        End Sub
    End Class


End Namespace
