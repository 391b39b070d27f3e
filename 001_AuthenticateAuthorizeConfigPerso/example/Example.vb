Imports AuthenticateAuthorizeConfigPersonalize

' Usage: Example <user> <password> <operations, comma-separated> <personalization key> <new value> <settings key>
Module Example
    Sub Main(ByVal args As String())
        Try
            ' Fewer than six arguments make an args index fail; that, like any failure below,
            ' lands in the Catch, which prints only the message.
            Dim principal As AdamPrincipal = AdamPrincipal.Login(args(0), args(1))
            Dim identity As AdamIdentity = CType(principal.Identity, AdamIdentity)
            Console.WriteLine("Name: " & identity.Name & ", authentication type: " & identity.AuthenticationType)
            For Each role As String In New String() {"Reader", "Manager"}
                Console.WriteLine("IsInRole(" & role & "): " & principal.IsInRole(role))
            Next
            ' The third argument is split at commas, so "read,write" checks two operations in one
            ' call.
            Console.WriteLine("AccessCheck(" & args(2) & "): " & principal.AccessCheck(args(2).Split(","c)))
            Console.WriteLine(args(3) & " before: " & identity(args(3)).ToString())
            identity(args(3)) = args(4)
            ' Reading the value back after the assignment shows whether the indexer kept the new
            ' value.
            Console.WriteLine(args(3) & " after: " & identity(args(3)).ToString())
            Console.WriteLine(args(5) & " setting: " & Config.GetConfigItemString(args(5)))
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub
End Module
