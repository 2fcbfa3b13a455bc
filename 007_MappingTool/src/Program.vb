''' <summary>
''' The start: shows the walkthrough splash, opens the MIT database named by the MITConnection
''' setting (ConnectToMIT ends the program if that fails), then runs the designer.
''' </summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Dim splash As New SplashScreen1
        splash.Show()
        Application.DoEvents()
        ConnectToMIT(My.Settings.MITConnection)
        Dim designer As New QueryDesignerDialog
        splash.Owner = designer
        Application.Run(designer)
    End Sub
End Module
