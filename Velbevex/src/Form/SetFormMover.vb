' Lets a form be dragged by a strip along its top. A left-button press inside the strip sets
' is_mover and records the grab point, mouse moves shift the form while is_mover is set, and
' releasing the left button clears it.
Imports System.Windows.Forms
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Namespace Form
Public Class SetFormMover
    Dim _form As System.Windows.Forms.Form
    Public is_mover As Boolean = False '创建一个布尔值：标识鼠标按键是否按下
    Public _point As Point
    Public _fw As Integer

    ''' <summary>
    ''' 设置窗体可拖动
    ''' </summary>
    ''' <param name="ls_form">窗体对象</param>
    ''' <param name="fw">窗体工作是高度，</param>
    Public Sub New(ByVal ls_form As System.Windows.Forms.Form, Optional ByVal fw As Integer = 5)
        _form = ls_form
        _fw = fw
        AddHandler _form.MouseDown, AddressOf Me._mouse_down
        AddHandler _form.MouseMove, AddressOf Me._mouse_mover
        AddHandler _form.MouseUp, AddressOf Me._mouse_up
    End Sub
    Public Sub _mouse_down(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            ' _fw is a percentage of the form's height, and / yields a Double, so with a height of
            ' 400 and fw of 5 a press at Y 20 or less starts a drag.
            If ((e.Location.Y / _form.Size.Height) * 100 <= _fw) Then
                is_mover = True
                _point = e.Location
            End If
        End If

    End Sub

    Public Sub _mouse_mover(ByVal sender As Object, ByVal e As MouseEventArgs)
        If is_mover = False Then
            Exit Sub
        End If
        ' e is relative to the form, which moves with the cursor, so the offset from the fixed
        ' grab point is the distance the form still has to travel.
        _form.Location = New Point(_form.Location.X + (e.X - _point.X), _form.Location.Y + (e.Y - _point.Y))
    End Sub
    Public Sub _mouse_up(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            is_mover = False
        End If
    End Sub

End Class
End Namespace
