''' <summary>
''' Reads configuration values from a directory store instead of the app config file. The shared
''' constructor binds a root entry once from the ADAMPath setting. GetConfigItem finds the entry
''' whose CN equals the key, and GetConfigItemString returns that entry's first SS-appsettingsattr
''' value.
''' </summary>
Public Class Config
    Private Sub New()
    End Sub
    ' doing it 2 step to do some error checking
    Private Shared ms_entry As System.DirectoryServices.DirectoryEntry

    Shared Sub New()
        ' Get the root of ADAM
        Dim adamRootString As Object = Configuration.ConfigurationSettings.AppSettings("ADAMPath")
        If adamRootString Is Nothing Then Throw New System.Exception("Can't find ADAMPath in the config file")
        ms_entry = New System.DirectoryServices.DirectoryEntry(adamRootString.ToString)
    End Sub

    Public Shared Function GetConfigItemString(ByVal p_key As String) As String
        ' Only the first value of the attribute is returned.
        Return GetConfigItem(p_key).Properties("SS-appsettingsattr").Item(0).ToString
    End Function

    Public Shared Function GetConfigItem(ByVal p_key As String) As Object
        Dim searcher As New System.DirectoryServices.DirectorySearcher(ms_entry, "(CN=" & p_key & ")")
        Dim result As System.DirectoryServices.SearchResult = searcher.FindOne
        ' A missing key throws rather than returning Nothing, so callers never receive a null
        ' entry.
        If result Is Nothing Then Throw New System.Exception("nothing found for query " & p_key)
        Return result.GetDirectoryEntry
    End Function
End Class
