Imports System.Reflection
Imports lh_SqlServerSelect

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class DialogTests
    ''' <summary>
    ''' Both dialogs are expected to save their settings into config.xml beside the application.
    ''' </summary>
    Private Shared ReadOnly ConfigFile As String = Path.Combine(Application.StartupPath, "config.xml")

    ''' <summary>
    ''' Reads an encoded value under SqlServer_Select, fails the test if nothing was saved, and
    ''' decodes the value with the given key.
    ''' </summary>
    Private Shared Function Saved(name As String, key As String) As String
        Dim encoded = New Velbevex.Config.Xml_Config(ConfigFile).Read("SqlServer_Select/" & name)
        Assert.NotEqual("", encoded)
        Return Velbevex.security.DesCipher.Decode(encoded, key)
    End Function

    <Fact>
    Public Sub SelectServerSavesTheTypedNameEncodedAndShowsItAgain()
        Using form As New SelectServer(False)
            form.Show()
            form.TextBox_ServerNanme.Text = "dbserver01"
            ' Button1 saves the typed server name.
            form.Button1.PerformClick()
        End Using
        ' The name must not appear in plain text; decoding with the dialog's key must give it
        ' back, and a new dialog must show it on load.
        Assert.DoesNotContain("dbserver01", File.ReadAllText(ConfigFile))
        Assert.Equal("dbserver01", Saved("ServerName", "CHANGE_ME_DES_KEY"))
        Using again As New SelectServer(False)
            again.Show()
            Assert.Equal("dbserver01", again.TextBox_ServerNanme.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SelectServerSlidesToTheListAndCopiesThePickedRowBack()
        Using form As New SelectServer(False)
            form.Show()
            Assert.Equal(0, form.Panel_服务器设置.Left)
            ' Button2 slides the list panel to the left edge and moves the settings panel fully
            ' off to the left.
            form.Button2.PerformClick()
            Assert.Equal(0, form.Panel_查看服务器.Left)
            Assert.True(form.Panel_服务器设置.Right <= 0)

            Dim table As New DataTable()
            For Each column In {"ServerName", "InstanceName", "IsClustered", "Version"}
                table.Columns.Add(column)
            Next
            table.Rows.Add("localhost", "SQLEXPRESS", "No", "10.0")
            table.Rows.Add("no-such-host.invalid", DBNull.Value, "No", "10.0")
            ' A type 1 message comes first, then a type 2 message carries the table that fills the
            ' grid.
            form.handes_type_2(New SelectServer.teminfo With {.type = 1})
            form.handes_type_2(New SelectServer.teminfo With {.type = 2, .table = table})
            ' Each grid row keeps only the server name and the instance, with a missing instance
            ' shown as empty.
            Assert.Equal({"no-such-host.invalid", ""}, form.DataGridView1.Rows(1).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
            form.DataGridView1.Rows(0).Selected = True
            ' Button3 copies the selected row back as server\instance and slides the settings
            ' panel back into view.
            form.Button3.PerformClick()

            Assert.Equal("localhost\SQLEXPRESS", form.TextBox_ServerNanme.Text)
            Assert.Equal("localhost\SQLEXPRESS", form.GetServerNanme)
            Assert.NotEqual("", form.GetServerAdress)
            Assert.Equal(0, form.Panel_服务器设置.Left)
        End Using
    End Sub

    ''' <summary>
    ''' Builds the dialog the way its constructor does once its key check has passed: base Form
    ''' constructor, field values, InitializeComponent, its Load and FormClosing handlers, then waits for the
    ''' server scan that Load starts.
    ''' </summary>
    Friend Shared Function DialogBehindItsCheck() As SelectSqlserverDialog
        Dim type = GetType(SelectSqlserverDialog)
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        ' Creating the object uninitialized skips every constructor, so neither the field
        ' initializers nor the key check run.
        Dim dialog = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(type), SelectSqlserverDialog)
        ' Runs Form's parameterless constructor on the bare object so that the base form is
        ' usable.
        GetType(Form).GetConstructor(Type.EmptyTypes).Invoke(dialog, Nothing)
        ' This is the key the dialog uses to encode and decode its saved settings.
        type.GetField("DesKey", flags).SetValue(dialog, "YOUR_DES_KEY")
        For Each name In {"GetSelectedSqlconnectionstring", "GetSelectedServerName", "GetSelectedUserName", "GetSelectedUserPasswrod"}
            ' Without initializers these public string fields would be Nothing, so each is set to
            ' "".
            type.GetField(name).SetValue(dialog, "")
        Next
        ' Called through reflection because the method is not public.
        type.GetMethod("InitializeComponent", flags).Invoke(dialog, Nothing)
        ' The handlers are bound by method name as instance delegates on this dialog.
        AddHandler dialog.Load, CType([Delegate].CreateDelegate(GetType(EventHandler), dialog, "sqlserverlist_Load"), EventHandler)
        AddHandler dialog.FormClosing, CType([Delegate].CreateDelegate(GetType(FormClosingEventHandler), dialog, "Form_数据库选择_FormClosing"), FormClosingEventHandler)
        dialog.Show()
        ' Load starts the server scan on its own thread; let its invoked steps finish first.
        PumpMessagesUntil(Function() Not dialog.PictureBox1.Visible)
        Return dialog
    End Function

    ''' <summary>
    ''' Runs the form thread's messages, so that steps invoked from a dialog's own threads run,
    ''' until done answers True or 30 seconds have passed.
    ''' </summary>
    Friend Shared Sub PumpMessagesUntil(done As Func(Of Boolean))
        Dim waited = Stopwatch.StartNew()
        ' DoEvents runs the calls that other threads have queued, and the 20 ms sleep keeps the
        ' loop from spinning; after 30 seconds the loop returns even if done never turned True,
        ' leaving the caller's asserts to fail.
        Do Until done() OrElse waited.Elapsed.TotalSeconds > 30
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub SqlserverDialogSavesEncodedAndLoadsTheSettingsAgain()
        Using dialog = DialogBehindItsCheck()
            dialog.TextBox_服务器地址.Text = "127.0.0.1,1433"
            dialog.TextBox_服务器账号.Text = "sa"
            dialog.TextBox_服务器密码.Text = "secret"
            ' Button5 saves the address, the account and the password in encoded form.
            dialog.Button5.PerformClick()
        End Using
        Assert.Equal("sa", Saved("SqlServerUser", "YOUR_DES_KEY"))
        ' The saved connection string joins the address, master as the database, the account and
        ' the password.
        Assert.Equal("Server=127.0.0.1,1433;Database=master;User Id=sa;Password=secret;", Saved("SqlServerconnectionstring", "YOUR_DES_KEY"))
        ' A second dialog loads the saved address and password back into its boxes.
        Using again = DialogBehindItsCheck()
            Assert.Equal("127.0.0.1,1433", again.TextBox_服务器地址.Text)
            Assert.Equal("secret", again.TextBox_服务器密码.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SqlserverDialogDoubleClickedRowFillsTheAddress()
        Using dialog = DialogBehindItsCheck()
            Dim table As New DataTable()
            For Each column In {"ServerName", "InstanceName", "IsClustered", "Version"}
                table.Columns.Add(column)
            Next
            table.Rows.Add("HOST", "SQLEXPRESS", "No", "10.0")
            ' A type 2 message fills the grid from the table.
            dialog.handes_type_(New SelectSqlserverDialog.teminfo With {.type = 2, .table = table})
            dialog.DataGridView1.Rows(0).Selected = True
            ' Button3 writes HOST\SQLEXPRESS into the address box and checks RadioButton1.
            dialog.Button3.PerformClick()
            Assert.Equal("HOST\SQLEXPRESS", dialog.TextBox_服务器地址.Text)
            Assert.True(dialog.RadioButton1.Checked)
        End Using
    End Sub
End Class
