''' <summary>
''' Shows SelectServer as a dialog and prints what was chosen, then creates SelectSqlserverDialog as
''' any caller would; its key check ends the process there.
''' </summary>
Module Program
    <STAThread>
    Sub Main()
        Using selector As New lh_SqlServerSelect.SelectServer()
            selector.ShowDialog()
            Console.WriteLine("GetServerNanme: " & selector.GetServerNanme)
            Console.WriteLine("GetServerAdress: " & selector.GetServerAdress)
        End Using
        Using dialog As New lh_SqlServerSelect.SelectSqlserverDialog()
            dialog.ShowDialog()
        End Using
    End Sub
End Module
