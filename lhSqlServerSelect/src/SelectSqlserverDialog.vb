Imports System.Threading

Public Class SelectSqlserverDialog

    ''' <summary>
    ''' The same key is used to encode in SaveSeting and decode in ReadSeting, so changing it makes
    ''' settings saved earlier unreadable through this class.
    ''' </summary>
    Private DesKey As String = "YOUR_DES_KEY"
    ''' <summary>
    ''' Set by the constructor and read only in Button5_Click, where it decides whether the success
    ''' message box appears before the dialog closes.
    ''' </summary>
    Private IsShowSaveSuccessDialog As Boolean = True

    Sub New(Optional ByVal IsShowSaveSuccessDialog As Boolean = True, Optional backg_img As Integer = 0)
        Dim expectedKey As String
        Dim selfAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(SelectSqlserverDialog))
        Dim callerAssembly As System.Reflection.Assembly
        Dim callerKey As String
        ' The identity string is the Base64 public key token followed directly by the Base64
        ' public key. It is built the same way for the caller, so the two can be compared with a
        ' single string check.
        Dim selfKey As String = Convert.ToBase64String(selfAssembly.GetName().GetPublicKeyToken()) & Convert.ToBase64String(selfAssembly.GetName().GetPublicKey())
        ' GetCallingAssembly is taken inside the constructor, so it names the assembly whose code
        ' executed New on this dialog.
        callerAssembly = System.Reflection.Assembly.GetCallingAssembly()
        callerKey = Convert.ToBase64String(callerAssembly.GetName().GetPublicKeyToken()) & Convert.ToBase64String(callerAssembly.GetName().GetPublicKey())
        expectedKey = "gFjeoLxYF8I=ACQAAASAAACUAAAABgIAAAAkAABSU0ExAAQAAAEAAQBj/4/aHTgSOw1QYjN13EHeQE8AoDqvIq3ezXprbYyvt/mtTtFUJ1eIJd93737n8/XSo6mKbg8WMeV/+MA8SEY5NdUvaE2wMKVVWE4XCVSYffxq4b3g5ndCIHnu5B8QaaWZkWkaypvJpYS4DH27vaxOIwZJ78h2fg+sYvMm1CswxQ=="
        ' Both this assembly and the calling assembly must equal the fixed string. If either
        ' differs, the whole process is killed, and the form is never initialized.
        If selfKey <> expectedKey Or callerKey <> expectedKey Then
            Process.GetCurrentProcess().Kill()
        Else
            ' 此调用是设计器所必需的。
            InitializeComponent()
            ' The fixed size matches the hard-coded coordinates in InitializeLayout, such as the
            ' close label at x=581 near the right edge.
            Me.Size = New Size(622, 324)
            ' 在 InitializeComponent() 调用之后添加任何初始化。
            Me.IsShowSaveSuccessDialog = IsShowSaveSuccessDialog
            ' Value 0 (the default) picks the blue image, and 1 picks the second image. Value 2
            ' and every other value share the same image.
            Select Case backg_img
                Case 0
                    Me.BackgroundImage = My.Resources.SelectSqlserverDialog_blue
                Case 1
                    Me.BackgroundImage = My.Resources.SelectSqlserverDialog_2
                Case 2
                    Me.BackgroundImage = My.Resources.SelectSqlserverDialog_gr
                Case Else
                    Me.BackgroundImage = My.Resources.SelectSqlserverDialog_gr
            End Select
        End If

    End Sub

    Private panel_mover As velbevex.form.panel.panel_scroll
    Private VThread As Thread
    Private ConnectionTestThread As Thread
    ''' <summary>
    ''' Saved settings are read before the layout is built, so the address, user and password boxes
    ''' are already filled when the panels appear.
    ''' </summary>
    Private Sub sqlserverlist_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ReadSeting()
        InitializeLayout()

    End Sub

    ''' <summary>
    ''' This creates panel_mover, which both radio button handlers dereference. If a radio handler
    ''' ran before this method, it would throw a null reference error.
    ''' </summary>
    Public Sub InitializeLayout()
        Panel_main.Location = New Point(33, 97)
        Panel_main.Size = New Size(559, 192)
        Panel_查看服务器.Parent = Panel_main
        Panel_服务器设置.Parent = Panel_main
        panel_mover = New velbevex.form.panel.panel_scroll(Panel_main)
        Dim form_move As New velbevex.form.SetFormMover(Me, 10)
        Dim form_round As New velbevex.form.FormRound(Me)
        Label_close.Parent = Me
        Label_close.BringToFront()
        Label_close.Location = New Point(581, 23)
        Label_close.BackColor = Color.Transparent

    End Sub
    ''' <summary>
    ''' Label_time is reset to "0" because Timer1_Tick parses that text as its counter. Any earlier
    ''' enumeration thread is aborted first, so only the new worker posts results to the grid.
    ''' </summary>
    Public Sub RefreshServerList()
        _is_是否选择数据库 = False
        DataGridView1.DataSource = Nothing
        PictureBox1.Visible = True
        Label_xinxi.Visible = True
        Label_time.Text = "0"
        Timer1.Enabled = True


        If Not IsNothing(VThread) Then VThread.Abort()
        VThread = New Thread(New ThreadStart(AddressOf Me.InitailData))
        VThread.SetApartmentState(ApartmentState.STA)
        VThread.Start()

    End Sub
    ''' <summary>
    ''' Message passed from a worker thread to the UI thread. It holds a step code and, for the
    ''' success step, the enumerated server table.
    ''' </summary>
    Public Class teminfo
        Public table As DataTable
        Public type As Integer
    End Class
    Private Delegate Sub handles_type(ByVal type_ As teminfo)
    ''' <summary>
    ''' Runs on the worker thread and reports progress through Invoke. Code 1 clears the columns,
    ''' then either code 2 with the table or code 3 for empty header columns, and finally code 4
    ''' hides the progress display.
    ''' </summary>
    Public Sub InitailData()


        Dim [handles] As New handles_type(AddressOf Me.handes_type_)

        Dim information As New teminfo()

        information.type = 1

        ' Invoke waits for the UI handler to finish. That is why one teminfo instance can be
        ' reused and its type changed for the next step.
        Me.Invoke([handles], New Object() {information})
        Try
            Dim sqlDataSources As System.Data.Sql.SqlDataSourceEnumerator = System.Data.Sql.SqlDataSourceEnumerator.Instance
            Dim dataTable As System.Data.DataTable = sqlDataSources.GetDataSources()
            If Not IsNothing(dataTable) Then

                information.type = 2
                information.table = dataTable
                Me.Invoke([handles], New Object() {information})
            Else
                information.type = 3
                Me.Invoke([handles], New Object() {information})
            End If

        Catch ex As ThreadAbortException

            ' An aborted worker returns here without posting code 4. The abort comes from
            ' RefreshServerList, which shows the progress display again, or from form closing.
            Return


        Catch ex As Exception
            information.type = 3
            Me.Invoke([handles], New Object() {information})

        End Try

        information.type = 4
        Me.Invoke([handles], New Object() {information})

    End Sub


    Private Delegate Sub handles_type2(ByVal type_ As teminfo)
    Private newPropertyValue As Boolean
    ''' <summary>
    ''' Executes on the UI thread for each code posted by InitailData. Codes 5 through 11 do
    ''' nothing.
    ''' </summary>
    Public Sub handes_type_(ByVal type_ As teminfo)


        Select Case type_.type
            Case 1

                DataGridView1.Columns.Clear()


            Case 2

                ' Headers are renamed by position, following the SqlDataSourceEnumerator column
                ' order: server name, instance name, clustered flag, version.
                DataGridView1.DataSource = type_.table
                DataGridView1.Columns(0).HeaderText = "服务器名称"
                DataGridView1.Columns(1).HeaderText = "数据库名称"
                DataGridView1.Columns(2).HeaderText = "是否集群"
                DataGridView1.Columns(3).HeaderText = "服务器版本"

            Case 3

                DataGridView1.Columns.Add("服务器名称", "服务器名称")
                DataGridView1.Columns.Add("数据库名称", "数据库名称")
                DataGridView1.Columns.Add("是否集群", "是否集群")
                DataGridView1.Columns.Add("服务器版本", "服务器版本")

            Case 4

                PictureBox1.Visible = False
                Label_xinxi.Visible = False
                Timer1.Enabled = False
            Case 5
            Case 6
            Case 7
            Case 8
            Case 9
            Case 10
            Case 11
        End Select
    End Sub

    ''' <summary>
    ''' The label text itself is the counter. After three ticks it reads "3", and the message ends
    ''' with "3(s)".
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Label_time.Text = Convert.ToInt32(Label_time.Text) + 1

        Label_xinxi.Text = "正在获取服务器列表请稍等..." & Label_time.Text & "(s)"
    End Sub


    ''' <summary>
    ''' Plain wrapper over newPropertyValue. In this class it is only ever set to False, when a
    ''' refresh starts.
    ''' </summary>
    Public Property _is_是否选择数据库() As Boolean
        Get
            Return newPropertyValue
        End Get
        Set(ByVal value As Boolean)
            newPropertyValue = value
        End Set
    End Property
    ''' <summary>
    ''' The selected row is used rather than the row in the event arguments, so the synthetic call
    ''' from the menu behaves the same. Server "DBHOST" with instance "SQLEXPRESS" gives
    ''' "DBHOST\SQLEXPRESS"; a null or empty instance gives "DBHOST" alone.
    ''' </summary>
    Private Sub DataGridView1_CellMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDoubleClick
        If IsNothing(DataGridView1) OrElse DataGridView1.Rows.Count <= 0 Then Return
        If Not (DataGridView1.SelectedRows.Count > 0 AndAlso DataGridView1.ColumnCount >= 4) Then
            Return
        End If

        If Not IsDBNull(DataGridView1.SelectedRows(0).Cells(1).Value) AndAlso Not String.IsNullOrEmpty(DataGridView1.SelectedRows(0).Cells(1).Value) Then
            TextBox_服务器地址.Text = DataGridView1.SelectedRows(0).Cells(0).Value() + "\" + DataGridView1.SelectedRows(0).Cells(1).Value()
        Else

            TextBox_服务器地址.Text = DataGridView1.SelectedRows(0).Cells(0).Value()
        End If

        ' Checking RadioButton1 fires its CheckedChanged handler, which moves the panel view away
        ' from the server list.
        RadioButton1.Checked = True


    End Sub

    ''' <summary>
    ''' Both radio handlers switch the visible panel inside Panel_main through panel_mover.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        panel_mover.setshow(0, 1, 50)

    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        panel_mover.setshow(1, 2, 50)
    End Sub

    Private Sub 选择此项ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 选择此项ToolStripMenuItem.Click
        ' The event arguments are placeholders, because the double-click handler reads only the
        ' current grid selection.
        DataGridView1_CellMouseDoubleClick(sender, New System.Windows.Forms.DataGridViewCellMouseEventArgs(0, 0, 0, 0, New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 1)))

    End Sub

    Private Sub 刷新显示ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 刷新显示ToolStripMenuItem.Click
        RefreshServerList()
    End Sub


    Private Sub Panel1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Panel1.Paint

    End Sub
    ''' <summary>
    ''' Public results read by the code that opened the dialog. Button5_Click fills all four;
    ''' ReadSeting and chulishi also write the connection string.
    ''' </summary>
    Public GetSelectedSqlconnectionstring As String = ""
    Public GetSelectedServerName As String = ""
    Public GetSelectedUserName As String = ""
    Public GetSelectedUserPasswrod As String = ""
    ''' <summary>
    ''' The database is always master. Saving happens before Close, and closing raises FormClosing,
    ''' which stops any running workers.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        GetSelectedSqlconnectionstring = "Server=" & TextBox_服务器地址.Text & ";Database=master;User Id=" & TextBox_服务器账号.Text & ";Password=" & TextBox_服务器密码.Text & ";"
        GetSelectedServerName = TextBox_服务器地址.Text
        GetSelectedUserName = TextBox_服务器账号.Text
        GetSelectedUserPasswrod = TextBox_服务器密码.Text
        SaveSeting()
        If IsShowSaveSuccessDialog Then
            MsgBox("设置成功")
        End If

        Me.Close()
    End Sub

    Private Sub DataGridView1_CellMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseClick




    End Sub


    ''' <summary>
    ''' A blank or whitespace-only address starts nothing. The worker's first step disables this
    ''' button until the test ends.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If String.IsNullOrWhiteSpace(TextBox_服务器地址.Text) Then Return
        ConnectionTestThread = New Thread(New ThreadStart(AddressOf chulishi))
        Label_server_info.Text = "正在检测是否可连接请稍等......."
        ConnectionTestThread.Start()
    End Sub

    ''' <summary>
    ''' Runs on its own thread. It rebuilds the public connection string with
    ''' Trusted_Connection=false appended, then posts code 1 to lock inputs, code 2 or 3 for the
    ''' result, and code 4 to unlock.
    ''' </summary>
    Public Sub chulishi()


        Dim [handles] As New handles_type(AddressOf Me.handes_type_2)

        Dim information As New teminfo()
        information.type = 1
        Dim sqlserver As lh.data.SqlHelper

        Me.Invoke([handles], New Object() {information})


        Me.GetSelectedSqlconnectionstring = "Server=" & TextBox_服务器地址.Text & ";Database=master;User Id=" & TextBox_服务器账号.Text & ";Password=" & TextBox_服务器密码.Text & ";Trusted_Connection=false;"

        sqlserver = New lh.data.SqlHelper()
        sqlserver.default_connectionstring = GetSelectedSqlconnectionstring
        If sqlserver.isDatabaseConnection(GetSelectedSqlconnectionstring) Then
            information.type = 2
            Me.Invoke([handles], New Object() {information})
        Else

            information.type = 3
            Me.Invoke([handles], New Object() {information})

        End If

        information.type = 4
        Me.Invoke([handles], New Object() {information})

    End Sub

    ''' <summary>
    ''' The "hh" format is a 12-hour clock, so a test at 14:05:09 is shown as "02:05:09".
    ''' </summary>
    Public Sub handes_type_2(ByVal type_ As teminfo)

        Select Case type_.type
            Case 1

                Button4.Enabled = False
                TextBox_服务器地址.Enabled = False
                TextBox_服务器账号.Enabled = False
                TextBox_服务器密码.Enabled = False
                Button5.Enabled = False


            Case 2

                Label_server_info.Text = "服务器连接成功!:" & Now().ToString("hh:mm:ss")

            Case 3

                Label_server_info.Text = "服务器连接失败!:" & Now().ToString("hh:mm:ss")


            Case 4

                Button4.Enabled = True
                TextBox_服务器地址.Enabled = True
                TextBox_服务器账号.Enabled = True
                TextBox_服务器密码.Enabled = True
                Button5.Enabled = True
            Case 5
            Case 6
        End Select
    End Sub

    ''' <summary>
    ''' The form is hidden before both worker threads are aborted, so the dialog disappears at once
    ''' while the threads are stopped.
    ''' </summary>
    Private Sub Form_数据库选择_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.Visible = False

        If Not IsNothing(VThread) Then
            VThread.Abort()

        End If
        If Not IsNothing(ConnectionTestThread) Then ConnectionTestThread.Abort()
    End Sub

    Private Sub Form_数据库选择_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


    End Sub

    ''' <summary>
    ''' The four values are DES-encoded under the SqlServer_Select section. These paths must stay
    ''' identical to the ones in ReadSeting.
    ''' </summary>
    Private Sub SaveSeting()

        Xml_config.Write("SqlServer_Select/SqlServerconnectionstring", velbevex.security.DesCipher.Encode(GetSelectedSqlconnectionstring, DesKey))
        Xml_config.Write("SqlServer_Select/SqlServerName", velbevex.security.DesCipher.Encode(GetSelectedServerName, DesKey))
        Xml_config.Write("SqlServer_Select/SqlServerUser", velbevex.security.DesCipher.Encode(GetSelectedUserName, DesKey))
        Xml_config.Write("SqlServer_Select/SqlServerPasswrod", velbevex.security.DesCipher.Encode(GetSelectedUserPasswrod, DesKey))


    End Sub
    ''' <summary>
    ''' An entry that is missing falls back to the empty default passed to Read before it is
    ''' decoded.
    ''' </summary>
    Private Sub ReadSeting()

        GetSelectedSqlconnectionstring = velbevex.security.DesCipher.Decode(Xml_config.Read("SqlServer_Select/SqlServerconnectionstring", ""), DesKey)
        TextBox_服务器地址.Text = velbevex.security.DesCipher.Decode(Xml_config.Read("SqlServer_Select/SqlServerName", ""), DesKey)
        TextBox_服务器账号.Text = velbevex.security.DesCipher.Decode(Xml_config.Read("SqlServer_Select/SqlServerUser", ""), DesKey)
        TextBox_服务器密码.Text = velbevex.security.DesCipher.Decode(Xml_config.Read("SqlServer_Select/SqlServerPasswrod", ""), DesKey)


    End Sub


    Private Sub Label_close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label_close.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Passes Nothing as arguments because the refresh handler ignores them.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call 刷新显示ToolStripMenuItem_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Reuses the menu's select action, which ends in the selection-based double-click logic.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Call 选择此项ToolStripMenuItem_Click(Nothing, Nothing)
    End Sub
End Class
