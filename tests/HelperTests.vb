Imports System.Reflection
Imports Velbevex

Public Class TextHelperTests
    <Fact>
    Public Sub GetContentReturnsTheMatchOrTheDefault()
        ' Returns the first match of the pattern.
        Assert.Equal("2026", Regex.RegularExpressions.get_content("year 2026 end", "\d+"))
        ' When nothing matches the result is "", not the default.
        Assert.Equal("", Regex.RegularExpressions.get_content("no digits", "\d+", "none"))
        ' An invalid pattern returns the default.
        Assert.Equal("none", Regex.RegularExpressions.get_content("text", "(", "none"))
    End Sub

    <Fact>
    Public Sub ChinaRoundOnBothSignsAndPercentage()
        ' Halves round toward positive infinity, so 1.25 goes to 1.3 and -1.25 to -1.2, while
        ' -1.26 goes to -1.3 as usual.
        Assert.Equal(1.3, Math.Math.ChinaRound(1.25, 1))
        Assert.Equal(-1.2, Math.Math.ChinaRound(-1.25, 1))
        Assert.Equal(-1.3, Math.Math.ChinaRound(-1.26, 1))
        ' 1/3 is shown as a percentage with one decimal.
        Assert.Equal("33.3%", Math.Math.Percentage(1, 3))
    End Sub

    <Fact>
    Public Sub SetTextBoxKeepsOnlyADecimalNumber()
        Dim box As New TextBox()
        ' After setup with 0, the box keeps "12.5" but clears "12", which has no decimal point.
        Form.TextBox_.SetTextBox(box, 0)
        box.Text = "12.5"
        Assert.Equal("12.5", box.Text)
        box.Text = "12"
        Assert.Equal("", box.Text)
    End Sub
End Class

Public Class DateAddTests
    ''' <summary>
    ''' Builds a timer that writes into a new label between [ and ], sets its private counters from
    ''' year down to second, runs one tick through reflection and returns the label text; counters
    ''' that are not passed keep their initial values.
    ''' </summary>
    Private Shared Function Tick(showType As Integer, ParamArray counters() As Integer) As String
        Dim label As New Label()
        Dim timer As New [Date].Date_.DateAdd(label, "[", "]", showType)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim names = {"Vyear", "VMonth", "Vdd", "Vhh", "Vmm", "Vss"}
        For i = 0 To counters.Length - 1
            timer.GetType().GetField(names(i), flags).SetValue(timer, counters(i))
        Next
        timer.GetType().GetMethod("TimeHandler", flags).Invoke(timer, Nothing)
        Return label.Text
    End Function

    <Fact>
    Public Sub LabelShowsTheElapsedTimeInEachFormat()
        ' One tick adds a second, so 6 becomes 07, shown as two digits.
        Assert.Equal("[07]", Tick(0, 0, 0, 0, 0, 0, 6))
        ' 59 seconds plus one carries to 01:00 in the minute-second format.
        Assert.Equal("[01:00]", Tick(1, 0, 0, 0, 0, 0, 59))
        Assert.Equal("[01:00:00]", Tick(2, 0, 0, 0, 0, 59, 59))
        Assert.Equal("[12:00:00]", Tick(2, 0, 0, 0, 11, 59, 59))
        ' 23:59:59 plus one second carries into one day.
        Assert.Equal("[01 00:00:00]", Tick(3, 0, 0, 0, 23, 59, 59))
        ' Day 30 plus the carried day becomes one month and zero days.
        Assert.Equal("[01-00 00:00:00]", Tick(4, 0, 0, 30, 23, 59, 59))
        ' Month 11 plus the carried month becomes one year.
        Assert.Equal("[0001-00-00 00:00:00]", Tick(5, 0, 11, 30, 23, 59, 59))
    End Sub
End Class

Public Class FormHelperTests
    <Fact>
    Public Sub CheckedListBoxItemsMoveWithTheirCheck()
        Dim list As New CheckedListBox()
        list.Items.AddRange({"a", "b", "c"})
        list.SetItemChecked(1, True)
        list.SelectedIndex = 1
        ' The selected item moves up one place together with its check mark; at the top, a second
        ' call changes nothing.
        Form.Control.CheckedListBox_.ItemTopMove(list)
        Assert.Equal({"b", "a", "c"}, list.Items.Cast(Of String))
        Assert.True(list.GetItemChecked(0))
        Form.Control.CheckedListBox_.ItemTopMove(list)
        Assert.Equal({"b", "a", "c"}, list.Items.Cast(Of String))
        list.SelectedIndex = 2
        ' At the bottom a down move changes nothing; from the top it moves down one place, and the
        ' check mark and the selection move with it.
        Form.Control.CheckedListBox_.ItemBottomMove(list)
        Assert.Equal({"b", "a", "c"}, list.Items.Cast(Of String))
        list.SelectedIndex = 0
        Form.Control.CheckedListBox_.ItemBottomMove(list)
        Assert.Equal({"a", "b", "c"}, list.Items.Cast(Of String))
        Assert.True(list.GetItemChecked(1))
        Assert.Equal(1, list.SelectedIndex)
    End Sub

    <Fact>
    Public Sub FormMovesOnlyWhenDraggedByItsTopBand()
        Using window As New System.Windows.Forms.Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(100, 100), .Size = New Size(300, 400)}
            Dim mover As New Form.SetFormMover(window, 5)
            ' A press 100 px down does not start a drag, so the move that follows leaves the form
            ' where it was.
            mover._mouse_down(window, New MouseEventArgs(MouseButtons.Left, 1, 50, 100, 0))
            mover._mouse_mover(window, New MouseEventArgs(MouseButtons.None, 0, 80, 140, 0))
            Assert.Equal(New Point(100, 100), window.Location)
            ' Pressed at (50, 10) and moved to (80, 30), the form moves by (30, 20), from (100,
            ' 100) to (130, 120).
            mover._mouse_down(window, New MouseEventArgs(MouseButtons.Left, 1, 50, 10, 0))
            mover._mouse_mover(window, New MouseEventArgs(MouseButtons.None, 0, 80, 30, 0))
            Assert.Equal(New Point(130, 120), window.Location)
            ' After the button is released, further moves are ignored.
            mover._mouse_up(window, New MouseEventArgs(MouseButtons.Left, 1, 80, 30, 0))
            mover._mouse_mover(window, New MouseEventArgs(MouseButtons.None, 0, 90, 40, 0))
            Assert.Equal(New Point(130, 120), window.Location)

            ' FormRound sets a region that leaves out the point 4 px in from each corner, while
            ' the centre stays inside.
            Dim round As New Form.FormRound(window)
            Assert.NotNull(window.Region)
            Using g = window.CreateGraphics()
                For Each corner In {New Point(4, 4), New Point(295, 4), New Point(295, 395), New Point(4, 395)}
                    Assert.False(window.Region.IsVisible(corner, g))
                Next
                Assert.True(window.Region.IsVisible(150, 200, g))
            End Using
        End Using
    End Sub
End Class
