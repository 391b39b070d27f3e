Imports System.IO
Imports Microsoft.Office.Interop.InfoPath.SemiTrust

' Opens forms in the InfoPath stand-in host, in a fresh work folder, and types commands at them.
Public MustInherit Class HostTest
    Implements IDisposable
    Private ReadOnly m_folder As String = Directory.GetCurrentDirectory()
    Protected ReadOnly App As New Application
    Protected Document As XDocument

    Protected Sub New()
        Dim work As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(work)
        Directory.SetCurrentDirectory(work)
    End Sub

    Protected Shared Function Part(ByVal name As String) As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(HostTest).Assembly.Location), "../../../..", name))
    End Function

    ''' <summary>Runs the commands (the first may be "open TEMPLATE [URI]"), answering confirms from answers; returns what the host printed.</summary>
    Protected Function Run(ByVal answers As String, ParamArray commands As String()) As String
        Dim out As TextWriter = Console.Out, input As TextReader = Console.In
        Dim printed As New StringWriter
        Console.SetOut(printed)
        Console.SetIn(New StringReader(answers))
        Try
            For Each line As String In commands
                If line.StartsWith("open ") And Document Is Nothing Then
                    Dim words As String() = line.Split(New Char() {" "c}, 3)
                    Document = New XDocument(App, words(1), If(words.Length > 2, words(2), Nothing))
                Else
                    Document = Document.Command(App, line)
                End If
            Next
        Finally
            Console.SetOut(out)
            Console.SetIn(input)
        End Try
        Return printed.ToString()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(m_folder)
    End Sub
End Class
