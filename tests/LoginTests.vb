''' <summary>
''' Drives sign-in through the Browser helper and checks where users land: the two known accounts
''' reach /customers.aspx, while a wrong password or unknown user stays on /login.aspx with the
''' invalid-credentials message in errTxt.
''' </summary>
Public Class LoginTests
    <Fact>
    Public Sub AdminIsSentToCustomers()
        Assert.Equal("/customers.aspx", Browser.SignIn("ADMIN", "adminpassword").Url.AbsolutePath)
    End Sub

    <Fact>
    Public Sub ClerkOfUserMastIsSentToCustomers()
        Assert.Equal("/customers.aspx", Browser.SignIn("CLERK1", "secret").Url.AbsolutePath)
    End Sub

    <Theory>
    <InlineData("ADMIN", "wrong")>
    <InlineData("CLERK1", "wrong")>
    <InlineData("NOBODY", "secret")>
    Public Sub WrongPasswordOrUnknownUserStaysOnLogin(ByVal user As String, ByVal password As String)
        Dim b As Browser = Browser.SignIn(user, password)
        Assert.Equal("/login.aspx", b.Url.AbsolutePath)
        Assert.Equal("Invalid User ID or Password", b.Value("errTxt"))
    End Sub
End Class
