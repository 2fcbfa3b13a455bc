Imports Xunit

Public Class MD5Tests
    <Fact>
    Public Sub CreateMD5GivesTheUpperCaseHexDigestOfTheText()
        ' 012 sends this digest of the identity as eidentity; it comes from 013's MD5.
        Assert.Equal("900150983CD24FB0D6963F7D28E17F72", PostToCRM.PostIssuesToSAM.CreateMD5("abc"))
        Assert.Equal(PostToCRM.PostIssuesToSAM.CreateMD5("1234AB"), New post_data_layer.postDataLayer("RPOS7").getMD5("1234AB"))
    End Sub
End Class
