Imports Velbevex
Imports Velbevex.data
Imports Velbevex.data.page

''' <summary>
''' Stores the connection string given as the argument through Xml_Config (encoded in config.xml),
''' reads it back as basis.sqlconnectionstring, fills a table through data.sql and prints page 2.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim config As New Config.Xml_Config("")
        config("default") = args(0)
        FillAndPrintPage()
    End Sub

    ''' <summary>
    ''' A method of its own, so that basis is first read after the connection string is stored.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining)>
    Sub FillAndPrintPage()
        Dim master As New sql(basis.sqlconnectionstring)
        If master.isDatabaseExists("velbevex_demo") Then master.DeleteDataBase("velbevex_demo")
        master.CreateDataBase("velbevex_demo")
        Dim connection = basis.sqlconnectionstring.Replace("master", "velbevex_demo")
        Dim demo As New sql(connection)
        demo.CreateTable("items")
        demo.CreateColumn("items", "name", SqlDbType.NVarChar)
        For i = 1 To 25
            demo.insert("items", {"name"}, {"item " & i})
        Next

        Dim source As New data_page_source(connection, "select * from items", 10)
        Dim page = source.GetCoustData(2)
        Console.WriteLine("page " & source.page_index & " of " & source.page_count)
        For Each row As DataRow In page.Rows
            Console.WriteLine(row("ID") & vbTab & row("name"))
        Next
    End Sub
End Module
