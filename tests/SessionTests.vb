Imports Xunit

Public Class SessionTests
    <Fact>
    Public Sub PageAnswersSessionExpiredUntilSignedIn()
        Dim browser As New Browser
        ' A fresh browser has no session, so the page answers Session Expired until SignIn sets
        ' UserCode.
        Assert.StartsWith("Session Expired.", browser.Ask("ReqType=Assessment-Home"))
        browser.SignIn("TESTER", "H1")
        Dim sPage As String = browser.Ask("ReqType=Assessment-Home")
        Assert.DoesNotContain("Session Expired.", sPage)
        Assert.Contains("Today's Pending Assessment", sPage)
    End Sub
End Class
