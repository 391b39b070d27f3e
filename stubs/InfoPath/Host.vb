' Stand-in for InfoPath 2003 (see SemiTrust.vb): the console host.
' Usage: host <form template> [solution URI], then one command a line on standard input (see
' XDocument.Command); "close" or the end of the input ends it.
Public Module Host
    Public Sub Main(ByVal args As String())
        Dim app As New Application
        Dim document As New XDocument(app, args(0), If(args.Length > 1, args(1), Nothing))
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing OrElse line.Trim() = "close" Then Exit Do
            If line.Trim() = "" Then Continue Do
            Try
                document = document.Command(app, line)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            End Try
        Loop
    End Sub
End Module
