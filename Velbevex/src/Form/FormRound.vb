' Clips a control to a rounded rectangle by building a path of four corner arcs, clockwise from
' the top-left, and assigning it as the control's Region. Vsize is the arc diameter, so 40 gives
' corner radii of 20 pixels; the size is read only once, so resizing the control later keeps the
' old shape.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Region
Namespace Form
Public Class FormRound
    Public Sub New(ByVal _from As System.Windows.Forms.Control, Optional ByVal Vsize As Integer = 40)

        Dim pa As System.Drawing.Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
        Dim x As Integer = 0
        Dim y As Integer = 0
        Dim width As Integer = _from.Size.Width
        Dim height As Integer = _from.Size.Height
        Dim diameter As Integer = Vsize

        Dim g As Graphics = _from.CreateGraphics
        pa.AddArc(x, y, diameter, diameter, 180, 90)
        pa.AddArc(width - diameter, y, diameter, diameter, 270, 90)
        pa.AddArc(width - diameter, height - diameter, diameter, diameter, 0, 90)
        pa.AddArc(x, height - diameter, diameter, diameter, 90, 90)

        pa.CloseAllFigures()
        _from.Region = New Region(pa)
        g.Dispose()

    End Sub


End Class
End Namespace
