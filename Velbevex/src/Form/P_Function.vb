' Attaches a change handler that cuts a TextBox's text down to a decimal-number match, and
' supplies rounding helpers in which Percentage formats a ratio through ChinaRound to one decimal
' place.
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace Form
    Public Class TextBox_
        Public Shared Sub SetTextBox(ByVal textbox As TextBox, ByVal lx As Integer)
            AddHandler textbox.TextChanged, AddressOf TextBox_TextChanged
        End Sub
        Private Shared Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim box = DirectCast(sender, TextBox)
            Console.WriteLine(box.Text)
            ' Keeps only digits, a required dot and optional trailing digits: 12.5 and 3. survive,
            ' while 12 or a1.2 become empty; Multiline lets ^ and $ match at each line, so the
            ' first fitting line is kept.
            box.Text = System.Text.RegularExpressions.Regex.Match(box.Text, "^\d+[\.][\d]*$", RegexOptions.Multiline).Value
        End Sub
    End Class
End Namespace

Namespace Math
    Public Class Math
        Public Shared Function ChinaRound(value As Double, decimals As Integer) As Double
            If value < 0 Then
                ' Negative halves round up: with decimals 1, -1.25 gives -1.2 and -1.26 gives -1.3.
                Return System.Math.Floor(value * System.Math.Pow(10, decimals) + 0.5) / System.Math.Pow(10, decimals)
            Else
                ' Positive halves go away from zero: 2.25 with decimals 1 gives 2.3.
                Return System.Math.Round(value, decimals, MidpointRounding.AwayFromZero)
            End If
        End Function
        ''' <summary>
        ''' 求出百分比
        ''' </summary>
        ''' <param name="values"></param>
        ''' <param name="maxvalues"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Percentage(values As Integer, maxvalues As Integer) As String
            ' VB's / yields a Double, so 1 of 3 gives 33.333... and is rounded to 33.3%; a zero
            ' maxvalues gives a non-finite value rather than an exception.
            Return ChinaRound(values / maxvalues * 100, 1).ToString() & "%"
        End Function
    End Class
End Namespace
