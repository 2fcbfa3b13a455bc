Imports PostToCRM
Imports TestSupport
Imports Xunit

' 012's PostIssuesToSAM posts to {GFTSERVER}/license_module/post_product_issues.php; the stand-in keeps each issue as support/<SUPPORT_ID>/post-1.xml.
Public Class PostIssuesTests
    <Fact>
    Public Sub PostErrorKeepsTheIssueWithItsSqlTextVerbatim()
        ' 001 posts failing SQL (clsProcess.vb:375); 012 escapes it in the XML, so the kept issue reads back as that text.
        Const sql As String = "select * from T where TS >= cast(cast(5 as bigint) as timestamp) and A<'x' & B+1"
        Using ws As New WebStandIn()
            Call New PostIssuesToSAM("RPOS7", "C77", "12-34", "AB", "7.0", ws.BaseUrl & "/samtest", "516-04.0").postError(sql, PostIssuesToSAM.severity.major, PostIssuesToSAM.priority.high, "PENDING CUSTOMER")
            Dim kept = ws.Kept("support/1/post-1.xml")
            Assert.NotNull(kept)
            Dim issue As New Xml.XmlDocument()
            issue.LoadXml(kept)
            Assert.Equal(sql, issue.SelectSingleNode("/POST_POS_ISSUE/description").InnerText)
            Assert.Contains("<idendity>1234AB</idendity><eidendity>" & PostIssuesToSAM.CreateMD5("1234AB") & "</eidendity><customer_id>C77</customer_id>", kept)
            Assert.Contains("<support_status>T4</support_status><severity>3</severity><priority>3</priority><base_product_id>500-07.0</base_product_id>", kept)
        End Using
    End Sub

    <Fact>
    Public Sub AnIssueWithoutCustomerIdIsRefusedAndNothingIsKept()
        ' 001 takes the customer id from MED_SHOP_MAST; when it is empty the server answers FAILURE and 012 only logs it.
        Using ws As New WebStandIn()
            Call New PostIssuesToSAM("RPOS7", "", "12-34", "AB", "7.0", ws.BaseUrl, "516-04.0").postError("restored locally", PostIssuesToSAM.severity.crash, PostIssuesToSAM.priority.urgent)
            Assert.Contains("post_product_issues.php" & vbTab & "200", IO.File.ReadAllText(IO.Path.Combine(ws.StateDir, "requests.log")))
            Assert.False(IO.Directory.Exists(IO.Path.Combine(ws.StateDir, "support", "1")))
        End Using
    End Sub
End Class
