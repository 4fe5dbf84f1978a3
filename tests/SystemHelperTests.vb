Imports System.Diagnostics
Imports Velbevex

Public Class EventLogTests
    <Fact>
    Public Sub EachWriteEntryOverloadWritesAnEntry()
        ' The "local:" form of MONO_EVENTLOG_TYPE makes Mono keep the event log as files under the
        ' given folder, and a fresh random folder means each run starts with an empty log.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()))
        Dim failure As Exception = Nothing
        ' Throwing and catching gives the exception a stack trace, as a real failure would have.
        Try
            Throw New InvalidOperationException("disk full")
        Catch ex As Exception
            failure = ex
        End Try
        ' Form.EventLog resolves through the Velbevex import; the entries are read back below with
        ' System.Diagnostics.EventLog.
        Dim log As New Form.EventLog("VelbevexTests")
        ' Each call writes one entry in call order, so entries(0) to entries(5) below match these
        ' six calls.
        log.WriteEntry(failure)
        log.WriteEntry("one", failure)
        log.WriteEntry("two", EventLogEntryType.Warning, failure)
        log.WriteEntry("three", EventLogEntryType.Error, 7, failure)
        log.WriteEntry("four", EventLogEntryType.Error, 8, 2S, failure)
        log.WriteEntry("five", EventLogEntryType.Error, 9, 3S, {1, 2}, failure)

        Dim entries = New System.Diagnostics.EventLog(System.Diagnostics.EventLog.LogNameFromSourceName("VelbevexTests", ".")).Entries.Cast(Of EventLogEntry)().ToList()
        Assert.Equal(6, entries.Count)
        Assert.All(entries, Sub(e) Assert.Contains("Message:disk full", e.Message))
        ' With no message given, the entry text begins with CRLF and then "FunctionName:".
        Assert.StartsWith(vbCrLf & "FunctionName:", entries(0).Message)
        Assert.StartsWith("one" & vbCrLf, entries(1).Message)
        Assert.Equal(EventLogEntryType.Warning, entries(2).EntryType)
        Assert.Equal(7, entries(3).InstanceId)
        Assert.Equal(2S, entries(4).CategoryNumber)
        ' The Integer array {1, 2} is expected back as the raw data bytes 1 and 2.
        Assert.Equal({CByte(1), CByte(2)}, entries(5).Data)
    End Sub
End Class

Public Class ServiceHostTests
    ''' <summary>
    ''' Mono reads the configuration once a process, so the addresses read are those that the file
    ''' held at the start, and the written ones are checked in the file.
    ''' </summary>
    <Fact>
    Public Sub EndpointAddressesAreReadFromAndWrittenToTheConfig()
        Dim configFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        ' Loads the file anew on each call, so it sees what the Set methods write, unlike the
        ' host's getters.
        Dim address = Function(kind As String, name As String) Xml.Linq.XDocument.Load(configFile).Descendants(kind).Elements("endpoint").First(Function(e) CStr(e.Attribute("name")) = name).Attribute("address").Value
        Dim host As New net.ServiceHost()
        Assert.Equal(address("service", "OrdersEndpoint"), host.GetServerEndpointAddress("OrdersEndpoint"))
        Assert.Equal(address("client", "StockClient"), host.GetClientEndpointAddress("StockClient"))
        ' An unknown endpoint name gives an empty string.
        Assert.Equal("", host.GetServerEndpointAddress("Missing"))

        ' A random port makes the written addresses almost surely differ from what the file held
        ' before.
        Dim port = New Random().Next(10000, 60000)
        host.SetServerEndpointAddress("OrdersEndpoint", $"http://127.0.0.1:{port}/orders")
        host.SetClientEndpointAddress("StockClient", $"http://127.0.0.1:{port}/stock")
        Assert.Equal($"http://127.0.0.1:{port}/orders", address("service", "OrdersEndpoint"))
        Assert.Equal($"http://127.0.0.1:{port}/stock", address("client", "StockClient"))
    End Sub
End Class

Public Class ToExcelTests
    <Fact>
    Public Sub GridIsWrittenAsTabSeparatedUnicodeText()
        ' Without this, the grid's trailing new row would be exported as well.
        Dim grid As New DataGridView With {.AllowUserToAddRows = False}
        grid.Columns.Add("a", "Name")
        grid.Columns.Add("b", "Note")
        grid.Columns.Add("c", "Hidden")
        grid.Columns(2).Visible = False
        grid.Rows.Add("pen", "one" & vbCrLf & "two", "x")
        grid.Rows.Add(Nothing, "a" & vbTab & "b", "y")
        Dim file = Path.GetTempFileName()
        ' The expected output is 72 bytes, so leftover filler from these 500 characters would fail
        ' the comparison unless the export replaces the whole file.
        IO.File.WriteAllText(file, New String("z"c, 500))

        data.ToExcel.form_DataGridviewToExcel(grid, file)

        Dim nl = Environment.NewLine
        ' A UTF-16 BOM, then the hidden column left out, a tab after every cell, line breaks and
        ' tabs inside cells turned into spaces, and an empty cell written as one space.
        Assert.Equal(Text.Encoding.Unicode.GetPreamble().Concat(Text.Encoding.Unicode.GetBytes(
            "Name" & vbTab & "Note" & vbTab & nl &
            "pen" & vbTab & "one two" & vbTab & nl &
            " " & vbTab & "a b" & vbTab & nl)), IO.File.ReadAllBytes(file))
    End Sub
End Class
