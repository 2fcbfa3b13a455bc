Module Program
    ' The start: the main screen; clsData.GetConnString reads "data source=..." from the command line.
    Sub Main()
        Application.Run(New frmTicket)
    End Sub
End Module
