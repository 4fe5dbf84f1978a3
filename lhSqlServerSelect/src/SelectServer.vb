' Lets the user pick a SQL Server instance, either typed by hand or chosen from a network scan,
' and keeps the choice encrypted in the XML config. Load restores the saved name and address and
' shows the settings panel inside a sliding panel host. A scan runs SqlDataSourceEnumerator on a
' worker thread, which sends teminfo steps to the UI thread through Invoke: 1 clears the grid, 2
' fills it, 3 resets the columns after an error and 4 restores the controls. Picking a row fills
' the public fields, saving writes them and closes the form, and closing aborts a running scan.
Option Explicit On

Public Class SelectServer

    ''' <summary>
    ''' SaveSeting encrypts with this key and ReadSeting decrypts with it, so both must use the same
    ''' value for stored settings to read back.
    ''' </summary>
    Private DesKey As String = "CHANGE_ME_DES_KEY"
    Private IsShowSaveSuccessDialog As Boolean = True
    Private panel_mover As velbevex.form.panel.panel_scroll
    Private th As System.Threading.Thread

    ''' <summary>
    ''' Holds the current choice. Load, Button3 and Button1 set these fields, and SaveSeting writes
    ''' them.
    ''' </summary>
    Public GetServerNanme As String = ""
    Public GetServerAdress As String = ""

    Private Sub SelectServer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '载入配置文件 保存的服务器IP
        ReadSeting()
        '设置c大小
        Me.Panel_main.Location = New Point(17, 29)
        Me.Panel_main.Size = New Size(519, 272)
        '设置滑块窗口
        Me.Panel_服务器设置.Parent = Me.Panel_main
        Me.Panel_查看服务器.Parent = Me.Panel_main
        '实例化 设置滑块窗口 并展示第一个panel
        Me.panel_mover = New velbevex.form.panel.panel_scroll(Me.Panel_main)
        '设置窗口可拖动
        Dim setmover = New velbevex.form.SetFormMover(Me, 5)
        Dim setshap = New velbevex.form.FormRound(Me)
        ' Button4 and Button3 make this same call to return to this view, while Button2 uses
        ' setshow(1, 2, 50).
        Me.panel_mover.setshow(0, 1, 50)

        '设置 label背景透明
        Me.Label_xinxi.Parent = Me.DataGridView1
        Me.Label_xinxi.BackColor = Color.Transparent
        '设置右上角x显示在上个层 并设置好坐标
        Me.Label_close.Parent = Me.Panel_服务器设置
        Me.Label_close.BringToFront()
        Me.Label_close.Location = New Point(480, 20)
    End Sub
    Public Sub StartServerScan()
        '开启线程 扫描局域网可用的服务器列表
        Me.PictureBox1.Visible = True
        Me.Label_xinxi.Visible = True
        Me.Label_time.Text = "0"

        ' The timer ticks up the elapsed counter. Button5 and Button3 stay disabled until step 4,
        ' so no second scan or pick can start while the grid is half filled.
        Me.Timer1.Enabled = True
        Me.Button5.Enabled = False
        Me.Button3.Enabled = False

        th = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf intdata))
        th.SetApartmentState(System.Threading.ApartmentState.STA)
        th.Start()
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Me.Invoke waits until handes_type_2 finishes on the UI thread, so
    ''' the single teminfo t can be changed and sent again between steps.
    ''' </summary>
    Public Sub intdata()
        Dim handle2 = New handles_type2(AddressOf handes_type_2)
        Dim t As New teminfo
        t.type = 1
        Me.Invoke(handle2, New Object() {t})
        Try
            t.type = 1
            Me.Invoke(handle2, New Object() {t})

            Dim instance As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance

            ' The table's first two columns are the server name and the instance name.
            Dim table As System.Data.DataTable = instance.GetDataSources()

            If IsNothing(table) = False Then
                '执行正常
                t.type = 2
                t.table = table
                Me.Invoke(handle2, New Object() {t})
            End If
        Catch ex As System.Threading.ThreadAbortException 'ignore
            Return
        Catch ex As Exception
            '执行错误
            t.type = 3
            Me.Invoke(handle2, New Object() {t})
            MsgBox(ex.Message)
        End Try
        ' Step 4 also runs after a caught error and when the table is Nothing, so the controls are
        ' always restored unless the thread was aborted.
        t.type = 4
        Me.Invoke(handle2, New Object() {t})
    End Sub

    ''' <summary>
    ''' Carries one step from intdata to handes_type_2. type picks the step, and table is used only
    ''' by step 2.
    ''' </summary>
    Public Class teminfo
        Public table As DataTable
        Public type As Integer
    End Class

    Private Delegate Sub handles_type2(ByVal type_ As teminfo)

    ''' <summary>
    ''' Always reached through Invoke, so it runs on the UI thread and can touch the controls.
    ''' </summary>
    Public Sub handes_type_2(ByVal type_ As teminfo)
        Select Case type_.type
            Case 1
                '初始化 datagridview1
                Me.DataGridView1.Rows.Clear()
                Me.DataGridView1.Columns.Clear()
            Case 2
                Me.DataGridView1.Columns.Add("服务器名称", "服务器名称")
                Me.DataGridView1.Columns.Add("服务器IP", "服务器IP")
                For select_ As Integer = 0 To type_.table.Rows.Count - 1 ' 行数
                    Dim tempText(1) As String
                    tempText(0) = type_.table.Rows(select_).Item(0).ToString
                    ' With server "DBHOST" and instance "SQLEXPRESS", the name becomes
                    ' "DBHOST\SQLEXPRESS". With an empty instance it stays "DBHOST".
                    If type_.table.Rows(select_).Item(1).ToString <> "" Then tempText(0) &= "\" & type_.table.Rows(select_).Item(1).ToString

                    Dim ip As String
                    ' Item(0) is the enumerated server name; it is resolved by DNS and only the
                    ' first address is kept for the IP column. A name that does not resolve keeps
                    ' its row with an empty IP.
                    Try
                        ip = Net.Dns.GetHostAddresses(type_.table.Rows(select_).Item(0).ToString).First.ToString
                    Catch ex As Net.Sockets.SocketException
                        ip = ""
                    End Try
                    tempText(1) = ip

                    Me.DataGridView1.Rows.Add(tempText)
                Next
            Case 3
                '执行错误！'
                Me.DataGridView1.Columns.Clear()
                Me.DataGridView1.Columns.Add("服务器名称", "服务器名称")
                Me.DataGridView1.Columns.Add("服务器IP", "服务器IP")
            Case 4
                Me.PictureBox1.Visible = False
                Me.Label_xinxi.Visible = False
                Me.Button5.Enabled = True
                Me.Button3.Enabled = True
                Me.Timer1.Enabled = False
            Case 5
            Case 6
            Case Else

        End Select
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        '设置时间定时器
        Me.Label_time.Text = Convert.ToInt32(Me.Label_time.Text) + 1
        Me.Label_xinxi.Text = "正在获取服务器列表请稍等..." + Me.Label_time.Text + "(s)"
    End Sub

    Public Sub New(Optional ByVal IsShowSaveSuccessDialog As Boolean = True, Optional ByVal backg_img As Integer = 0)
        ' The size is fixed before InitializeComponent and also set as the maximum, so the form
        ' cannot grow past it.
        Me.Size = New Size(554, 320)
        Me.MaximumSize = Me.Size
        InitializeComponent()
        Me.IsShowSaveSuccessDialog = IsShowSaveSuccessDialog
        Select backg_img
            Case 0
                Me.BackgroundImage = My.Resources.SelectDatabase7
            Case 1
                Me.BackgroundImage = My.Resources.SelectDatabase8
            Case 2
                Me.BackgroundImage = My.Resources.SelectDatabase9
            Case Else
                Me.BackgroundImage = My.Resources.SelectDatabase7
        End Select
    End Sub
    Private Sub SaveSeting()
        ' Both values are encrypted with DesKey under the paths that ReadSeting reads back.
        Module1.Xml_config.Write("SqlServer_Select/ServerAddress", velbevex.security.DesCipher.Encode(Me.GetServerAdress, Me.DesKey))
        Module1.Xml_config.Write("SqlServer_Select/ServerName", velbevex.security.DesCipher.Encode(Me.GetServerNanme, Me.DesKey))
    End Sub
    Private Sub ReadSeting()
        ' Fills the public fields and the text box, so a reopened form starts from the last saved
        ' choice.
        Me.GetServerAdress = velbevex.security.DesCipher.Decode(Module1.Xml_config.Read("SqlServer_Select/ServerAddress", ""), Me.DesKey)
        Me.GetServerNanme = velbevex.security.DesCipher.Decode(Module1.Xml_config.Read("SqlServer_Select/ServerName", ""), Me.DesKey)
        Me.TextBox_ServerNanme.Text = Me.GetServerNanme
        Me.TextBox_ServerNanme.SelectionStart = Me.TextBox_ServerNanme.TextLength ' 将光标放置末尾
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.panel_mover.setshow(1, 2, 50)
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Me.panel_mover.setshow(0, 1, 50)
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Without a selected row the panel stays as it is.
        If Me.DataGridView1.SelectedRows.Count <= 0 Then Return
        ' Only a row with an IP replaces both fields. Otherwise only the text box changes, and
        ' GetServerAdress keeps its earlier value.
        If IsDBNull(Me.DataGridView1.SelectedRows(0).Cells(1).Value) = False AndAlso String.IsNullOrEmpty(Me.DataGridView1.SelectedRows(0).Cells(1).Value) = False Then
            '有IP
            Me.GetServerNanme = Me.DataGridView1.SelectedRows(0).Cells(0).Value
            Me.GetServerAdress = Me.DataGridView1.SelectedRows(0).Cells(1).Value
            Me.TextBox_ServerNanme.Text = Me.GetServerNanme
        Else
            Me.TextBox_ServerNanme.Text = Me.DataGridView1.SelectedRows(0).Cells(0).Value
        End If
        Me.panel_mover.setshow(0, 1, 50)
    End Sub

    Private Sub DataGridView1_CellContentDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick
        ' A double-click picks the row the same way the Button3 click does.
        Button3_Click(sender, e)
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        StartServerScan()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Only the name comes from the text box. The address stays as set by Load or by the last
        ' row picked with an IP.
        Me.GetServerNanme = Me.TextBox_ServerNanme.Text
        If IsShowSaveSuccessDialog = True Then
            MsgBox("设置成功", , "")
        End If
        SaveSeting()
        Me.Close()
    End Sub

    Private Sub Panel_main_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel_main.Paint

    End Sub

    Private Sub Label_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label_close.Click
        Me.Close()
    End Sub
    Private Sub SelectServer_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The form is hidden first. The scan thread is aborted only if a scan was ever started,
        ' since th stays Nothing until then.
        Me.Visible = False
        If IsNothing(th) Then Exit Sub
        th.Abort()
    End Sub
End Class
