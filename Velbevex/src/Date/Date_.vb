' Counts elapsed seconds on a one-second Windows Forms timer and writes the count into a label as
' a padded time string. The nested DateAdd keeps six counters that TimeHandler advances with
' carries on each tick, then formats them and writes them into the label. SetTimeClear zeroes the
' counters, and the label shows the cleared count only on the next tick. The counters measure time
' elapsed since construction, not the wall clock.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms

Namespace [Date]
Public Class Date_
    Class DateAdd
        ''' <summary>
        ''' All counters start at zero, so year, month and day count completed units: day runs from
        ''' 0 to 30 and month from 0 to 11 before carrying.
        ''' </summary>
        Dim Vyear% = 0, VMonth% = 0, Vdd% = 0, Vhh% = 0, Vmm% = 0, Vss% = 0
        Dim Vtimer As Windows.Forms.Timer
        Dim Vlabel As Windows.Forms.Label
        Dim VheadContent$ = ""
        Dim VFootContent$ = ""
        Dim VShowType% = 0
        ''' <summary>
        ''' 实例化
        ''' </summary>
        ''' <param name="Label">显示时间的度量</param>
        ''' <param name="HeadContent">头部添加文字可以为空</param>
        ''' <param name="FootContent">尾部添加文字可以为空</param>
        ''' <param name="ShowType">显示类型 默认：0 秒
        ''' <para>1： 分秒</para> 
        ''' <para>2： 时分秒</para> 
        ''' <para>3： 日 时分秒</para> 
        ''' <para>4： 月 日 时分秒</para> 
        ''' <para>5： 年月日 时分秒</para> 
        ''' </param>
        Public Sub New(ByVal Label As Windows.Forms.Label, Optional ByVal HeadContent$ = "", Optional ByVal FootContent$ = "", Optional ByVal ShowType% = 0)
            Vlabel = Label
            Vtimer = New Windows.Forms.Timer()
            ' Ticks are raised on the UI thread that owns the form, which lets TimeHandler set
            ' Vlabel.Text directly without marshalling.
            Vtimer.Enabled = True
            Vtimer.Interval = 1000
            ' TimeHandler takes no parameters; VB's relaxed delegate conversion still lets it
            ' handle Tick.
            AddHandler Vtimer.Tick, AddressOf TimeHandler
            VheadContent = HeadContent
            VFootContent = FootContent
            VShowType = ShowType
        End Sub
        ''' <summary>
        ''' 时间线程事件
        ''' </summary>
        Private Sub TimeHandler()
            ' Carry chain: 60 seconds make a minute, 60 minutes an hour, 24 hours a day; after
            ' 3661 ticks ShowType 2 shows 01:01:01.
            Vss = Vss + 1
            If Vss >= 60 Then
                Vss = 0
                Vmm = Vmm + 1
            End If
            If Vmm >= 60 Then
                Vmm = 0
                Vhh = Vhh + 1
            End If
            If Vhh >= 24 Then
                Vhh = 0
                Vdd = Vdd + 1
            End If
            If Vdd >= 31 Then
                Vdd = 0
                VMonth = VMonth + 1
            End If
            If VMonth >= 12 Then
                VMonth = 0
                Vyear = Vyear + 1
            End If


            ' Assigning the Integer counters to these String variables converts them to decimal
            ' text, and the checks below left-pad that text with zeros: year 7 becomes 0007 and
            ' second 5 becomes 05, while values already at full width stay as they are.
            Dim Vs_year$ = "", Vs_month$ = "", Vs_dd$ = "", Vs_hh$ = "", Vs_mm$ = "", Vs_ss$ = ""
            Vs_year = Vyear
            Vs_month = VMonth
            Vs_dd = Vdd
            Vs_hh = Vhh
            Vs_mm = Vmm
            Vs_ss = Vss
            If Vs_year.Length < 4 Then
                Vs_year = StrDup(4 - Vs_year.Length, "0") & Vs_year
            End If
            If Vs_month.Length < 2 Then
                Vs_month = StrDup(2 - Vs_month.Length, "0") & Vs_month
            End If
            If Vs_dd.Length < 2 Then
                Vs_dd = StrDup(2 - Vs_dd.Length, "0") & Vs_dd
            End If
            If Vs_hh.Length < 2 Then
                Vs_hh = StrDup(2 - Vs_hh.Length, "0") & Vs_hh
            End If
            If Vs_mm.Length < 2 Then
                Vs_mm = StrDup(2 - Vs_mm.Length, "0") & Vs_mm
            End If
            If Vs_ss.Length < 2 Then
                Vs_ss = StrDup(2 - Vs_ss.Length, "0") & Vs_ss
            End If
            ' A ShowType outside 0 to 5 matches no case, so the label keeps its previous text.
            Select Case VShowType
                Case 5
                    Vlabel.Text = VheadContent & Vs_year & "-" & Vs_month & "-" & Vs_dd & " " & Vs_hh & ":" & Vs_mm & ":" & Vs_ss & VFootContent
                Case 4
                    Vlabel.Text = VheadContent & Vs_month & "-" & Vs_dd & " " & Vs_hh & ":" & Vs_mm & ":" & Vs_ss & VFootContent
                Case 3
                    Vlabel.Text = VheadContent & Vs_dd & " " & Vs_hh & ":" & Vs_mm & ":" & Vs_ss & VFootContent
                Case 2
                    Vlabel.Text = VheadContent & Vs_hh & ":" & Vs_mm & ":" & Vs_ss & VFootContent
                Case 1
                    Vlabel.Text = VheadContent & Vs_mm & ":" & Vs_ss & VFootContent
                Case 0
                    Vlabel.Text = VheadContent & Vs_ss & VFootContent
            End Select
        End Sub
        ''' <summary>
        ''' 设置时间清零
        ''' </summary>
        Public Sub SetTimeClear()
            ' The label is not refreshed here; because TimeHandler increments before it formats,
            ' the first tick after clearing shows one second, for example 00:01 for ShowType 1.
            Vss = 0
            Vyear = 0
            VMonth = 0
            Vdd = 0
            Vhh = 0
            Vmm = 0
            Vss = 0
        End Sub
    End Class

End Class
End Namespace
