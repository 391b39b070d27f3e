Imports AuthenticateAuthorizeConfigPersonalize
Imports Xunit

' Part 001 against the ADAM stand-in (stubs/adam, seeded afresh by start.sh) and the shipped store.
Public Class AdamTests
    <Fact> Public Sub LoginLoadsIdentityAndRoles()
        ' Login checks the password against the store and loads an identity whose authentication
        ' type is "ADAM"; the seeded roles give alice Reader but not Manager.
        Dim principal As AdamPrincipal = AdamPrincipal.Login("alice", "alice-pwd")
        Assert.Equal("alice", principal.Identity.Name)
        Assert.Equal("ADAM", principal.Identity.AuthenticationType)
        Assert.True(principal.IsInRole("Reader"))
        Assert.False(principal.IsInRole("Manager"))
    End Sub

    <Fact> Public Sub LoginFailsForWrongPasswordOrUnknownUser()
        ' A wrong password and an unknown user raise the same plain Exception with the same
        ' message, so a caller cannot tell the two cases apart.
        Assert.Equal("Login Failed", Assert.Throws(Of Exception)(Function() AdamPrincipal.Login("alice", "wrong")).Message)
        Assert.Equal("Login Failed", Assert.Throws(Of Exception)(Function() AdamPrincipal.Login("nobody", "alice-pwd")).Message)
    End Sub

    <Fact> Public Sub AccessCheckNeedsEveryOperationGranted()
        Dim principal As AdamPrincipal = AdamPrincipal.Login("bob", "bob-pwd")
        ' AccessCheck takes an array that may mix operation names and numbers; one operation not
        ' granted makes the whole check false.
        Assert.True(principal.AccessCheck(New Object() {"OpenMenu", 2}))
        Assert.False(AdamPrincipal.Login("alice", "alice-pwd").AccessCheck(New Object() {"OpenMenu", "DeleteRecord"}))
    End Sub

    <Fact> Public Sub PersonalizationIsReadAndWritten()
        Dim identity As AdamIdentity = CType(AdamPrincipal.Login("bob", "bob-pwd").Identity, AdamIdentity)
        Dim before As String = identity("Theme").ToString()
        ' Reading the theme back through a fresh login shows the write reached the store; the
        ' value is restored afterwards, but only if the assertion passed.
        identity("Theme") = before & "+"
        Assert.Equal(before & "+", CType(AdamPrincipal.Login("bob", "bob-pwd").Identity, AdamIdentity)("Theme"))
        identity("Theme") = before
        ' A missing attribute fails with its name followed by "not found".
        Assert.Equal("Nope not found", Assert.Throws(Of Exception)(Function() identity("Nope")).Message)
    End Sub

    <Fact> Public Sub ConfigItemsComeFromThePartitionRoot()
        Assert.Equal("25", Config.GetConfigItemString("PageSize"))
        Assert.Equal("nothing found for query Nope", Assert.Throws(Of Exception)(Function() Config.GetConfigItem("Nope")).Message)
    End Sub
End Class
