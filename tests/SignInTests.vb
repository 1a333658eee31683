''' <summary>
''' Checks sign-in against the fixture's accounts: a signed-in account is seen by every new
''' AuthManager and lets GoogleFeedManager fetch the spreadsheet feed, sign-out ends it for every
''' instance, and a wrong password or unknown account is refused.
''' </summary>
Public Class SignInTests
    Implements IClassFixture(Of GoogleServerFixture)

    <Fact>
    Public Sub SignInKeepsTheAccountForEveryInstanceAndSignOutEndsIt()
        GoogleServerFixture.SignIn(GoogleServerFixture.MemberEmail, GoogleServerFixture.MemberPassword)

        Dim auth As New AuthManager
        Assert.True(auth.IsAuthenticated)
        Assert.Equal(GoogleServerFixture.MemberEmail, auth.Username)
        Assert.NotNull(New GoogleFeedManager().GetSpreadsheetFeed())

        auth.SignOut()
        Assert.False(New AuthManager().IsAuthenticated)
        ' With nobody signed in, constructing GoogleFeedManager throws with this exact message.
        Dim refused = Assert.Throws(Of Exception)(Function() New GoogleFeedManager())
        Assert.Equal("Please Sign In First", refused.Message)
    End Sub

    <Fact>
    Public Sub UnknownAccountOrWrongPasswordIsRefused()
        Dim auth As New AuthManager
        Assert.False(auth.Authenticate(GoogleServerFixture.ManagerEmail, "wrong", "PMBasicClient"))
        Assert.False(auth.Authenticate("nobody@projectgoo.test", GoogleServerFixture.ManagerPassword, "TeamBasicClient"))
    End Sub

End Class
