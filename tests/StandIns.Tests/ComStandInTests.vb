Imports System.IO
Imports Xunit
Imports post_data_layer

' CreateObject in 013 finds the COM stand-ins by ProgId in the program's folder.
Public Class ComStandInTests
    <Fact>
    Public Sub LicenceComponentRefusesBlowFish()
        Dim log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logs", "postdatalayer_log.txt")
        If File.Exists(log) Then File.Delete(log)
        Assert.Null(common_connection.getBlowFishValue("D", "abc"))
        Assert.Contains("Licence component refused", File.ReadAllText(log))
    End Sub
End Class
