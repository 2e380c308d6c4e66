' The page opens for a signed-in user.
Public Class PageTests
    <Fact>
    Public Sub SignedInUserSeesTodaysPendingSamplesAndTheButtonsOfHisRights()
        Reset()
        Dim admin As Browser = Browser.SignIn("admin")
        ' The expected order is the list's own, not sample-number order: S1002 comes before S1001.
        Assert.Equal({"S1002", "S1001", "S1003", "S1004"}, admin.Listed())
        Assert.Contains("<option value=""MH02"">City Hospital Annex</option>", admin.Html)
        Assert.Contains(">Biochemistry</a>", admin.Html)
        Assert.Contains(">Haematology</a>", admin.Html)
        Assert.Contains("id=""btSave""", admin.Html)
        Assert.Contains("id=""btnReject""", admin.Html)

        Dim clerk As Browser = Browser.SignIn("clerk")
        ' The clerk sees the same four pending rows but has neither the save nor the reject
        ' button.
        Assert.Equal(4, clerk.Listed().Length)
        Assert.DoesNotContain("id=""btSave""", clerk.Html)
        Assert.DoesNotContain("id=""btnReject""", clerk.Html)
    End Sub

    <Fact>
    Public Sub RequestWithoutSessionIsSentToSignIn()
        ' A new Browser carries no cookies and so has no session, which makes the page redirect it
        ' to Login.aspx.
        Dim b As New Browser
        b.Open(Browser.PagePath)
        Assert.Equal("/Login.aspx", b.Address.AbsolutePath)
        Assert.Contains("btnSignIn", b.Html)
    End Sub
End Class
