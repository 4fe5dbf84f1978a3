Namespace Form.Control
Public Class CheckedListBox_
    ''' <summary>
    ''' CheckedListBox控件向上移动
    ''' </summary>
    ''' <param name="VCheckListbox">CheckedListBox控件实例</param>
    Public Shared Sub ItemTopMove(ByVal VCheckListbox As System.Windows.Forms.CheckedListBox)
        ' Exits when nothing is selected (SelectedIndex is -1) or the item is already first (index
        ' 0), so the index i - 1 used below is never negative.
        If VCheckListbox.Items.Count > 0 AndAlso VCheckListbox.SelectedIndex > 0 Then
        Else
            Exit Sub
        End If

        ' The item and its index are captured before RemoveAt, because removing the item changes
        ' the selection.
        Dim item As Object = VCheckListbox.SelectedItem
        Dim i As Integer = VCheckListbox.SelectedIndex
        ' The check state is read before removal because removing the item drops it; it is
        ' restored at the new index.
        Dim isChecked As Boolean = VCheckListbox.GetItemChecked(i)

        VCheckListbox.Items.RemoveAt(i)

        ' Inserting at i - 1 pushes the former upper neighbour down to i; for example, moving
        ' index 2 of [A, B, C] gives [A, C, B].
        VCheckListbox.Items.Insert(i - 1, item)
        VCheckListbox.SetItemChecked(i - 1, isChecked)
        ' Keeping the moved item selected lets repeated calls move it further.
        VCheckListbox.SelectedIndex = i - 1

    End Sub
    ''' <summary>
    ''' CheckedListBox控件向下移动
    ''' </summary>
    ''' <param name="VCheckListbox">CheckedListBox控件实例</param>
    Public Shared Sub ItemBottomMove(ByVal VCheckListbox As System.Windows.Forms.CheckedListBox)
        ' Exits when nothing is selected or the item is already last; for example, with 3 items,
        ' index 2 stops here.
        If VCheckListbox.Items.Count < 0 OrElse VCheckListbox.SelectedIndex < 0 Then
            Exit Sub
        ElseIf VCheckListbox.SelectedIndex = VCheckListbox.Items.Count - 1 Then
            Exit Sub
        End If
        Dim item As Object = VCheckListbox.SelectedItem
        Dim i As Integer = VCheckListbox.SelectedIndex
        Dim isChecked As Boolean = VCheckListbox.GetItemChecked(i)

        VCheckListbox.Items.RemoveAt(i)
        ' After RemoveAt(i), index i + 1 lies after the former lower neighbour; for example, index
        ' 0 of [A, B, C] becomes [B, C], then [B, A, C].
        VCheckListbox.Items.Insert(i + 1, item)
        VCheckListbox.SetItemChecked(i + 1, isChecked)
        VCheckListbox.SelectedIndex = i + 1

    End Sub
End Class
End Namespace
