Namespace Form.panel
''' <summary>
''' Slider window: lays the container's child panels side by side, in the order of its Controls,
''' and slides them step pixels at a time until children a to b - 1 fill the container.
''' </summary>
Public Class panel_scroll
    Private _container As System.Windows.Forms.Control
    Private _offset As Integer = 0

    Public Sub New(ByVal container As System.Windows.Forms.Control)
        _container = container
    End Sub

    Public Sub setshow(ByVal a As Integer, ByVal b As Integer, ByVal [step] As Integer)
        Dim width As Integer = _container.Width \ (b - a)
        Dim target As Integer = -a * width
        Do
            If _offset < target Then
                _offset = System.Math.Min(_offset + [step], target)
            Else
                _offset = System.Math.Max(_offset - [step], target)
            End If
            For i As Integer = 0 To _container.Controls.Count - 1
                _container.Controls(i).SetBounds(i * width + _offset, 0, width, _container.Height)
            Next
            _container.Update()
        Loop Until _offset = target
    End Sub
End Class
End Namespace
