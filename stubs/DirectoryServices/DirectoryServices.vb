' Stand-in for System.DirectoryServices (not a real ADSI client): only the members the parts call,
' over Mono's Novell.Directory.Ldap. Octet-string values (objectSid) come back as Byte(), the rest
' as String; property writes stay in the entry's cache until CommitChanges; the bind happens at
' the first search or property read, so a bad password fails there with the server's message.
Imports System.Collections.Generic
Imports Novell.Directory.Ldap

Namespace System.DirectoryServices

    <Flags()> Public Enum AuthenticationTypes
        None = 0
        Secure = 1
        Encryption = 2
        SecureSocketsLayer = 2
        Anonymous = 16
        ServerBind = 512
    End Enum

    Public Class DirectoryEntry
        Implements IDisposable
        Private ReadOnly m_server As String
        Private ReadOnly m_dn As String
        Private ReadOnly m_user As String
        Private ReadOnly m_password As String
        Private ReadOnly m_authenticationType As AuthenticationTypes
        Private m_connection As LdapConnection
        Private m_octetStrings As List(Of String)
        Private m_properties As PropertyCollection

        Public Sub New(ByVal path As String)
            Me.New(path, Nothing, Nothing, AuthenticationTypes.None)
        End Sub

        ''' <param name="path">LDAP://host:port/DN</param>
        Public Sub New(ByVal path As String, ByVal username As String, ByVal password As String, ByVal authenticationType As AuthenticationTypes)
            Dim rest As String = path.Substring(path.IndexOf("//") + 2)
            m_server = rest.Substring(0, rest.IndexOf("/"))
            m_dn = rest.Substring(m_server.Length + 1)
            m_user = username
            m_password = password
            m_authenticationType = authenticationType
        End Sub

        Public ReadOnly Property AuthenticationType() As AuthenticationTypes
            Get
                Return m_authenticationType
            End Get
        End Property

        Public ReadOnly Property Properties() As PropertyCollection
            Get
                If m_properties Is Nothing Then
                    Dim results As LdapSearchResults = Connection().Search(m_dn, LdapConnection.SCOPE_BASE, "(objectClass=*)", Nothing, False)
                    m_properties = New PropertyCollection(results.next(), m_octetStrings)
                End If
                Return m_properties
            End Get
        End Property

        Public Sub CommitChanges()
            If m_properties Is Nothing Then Return
            Dim mods As New List(Of LdapModification)
            For Each name As String In m_properties.Changed
                Dim attribute As New LdapAttribute(name)
                For Each value As Object In m_properties(name).Values
                    attribute.addValue(value.ToString())
                Next
                mods.Add(New LdapModification(LdapModification.REPLACE, attribute))
            Next
            If mods.Count > 0 Then Connection().Modify(m_dn, mods.ToArray())
            m_properties.Changed.Clear()
        End Sub

        ''' <summary>Closes the entry's connection, if it has opened one.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If m_connection Is Nothing Then Return
            Close(m_connection)
            m_connection = Nothing
        End Sub

        ''' <summary>
        ''' Ends the session with an unbind, after which the server closes the connection and the
        ''' library's reader stops. (The library's Disconnect crashes the process over SSL in Mono's build.)
        ''' </summary>
        Private Shared Sub Close(ByVal conn As LdapConnection)
            conn.SendRequest(New LdapUnbindRequest(Nothing), Nothing)
            For i As Integer = 1 To 100
                If Not conn.Connected Then Return
                Threading.Thread.Sleep(10)
            Next
        End Sub

        Friend Function Entry(ByVal dn As String) As DirectoryEntry
            Return New DirectoryEntry("LDAP://" & m_server & "/" & dn, m_user, m_password, m_authenticationType)
        End Function

        Friend Function Search(ByVal filter As String) As SearchResultCollection
            Dim found As New SearchResultCollection
            Dim results As LdapSearchResults = Connection().Search(m_dn, LdapConnection.SCOPE_SUB, filter, Nothing, False)
            While results.hasMore()
                found.Add(New SearchResult(Me, New PropertyCollection(results.next(), m_octetStrings)))
            End While
            Return found
        End Function

        Private Function Connection() As LdapConnection
            If m_connection Is Nothing Then
                Dim colon As Integer = m_server.LastIndexOf(":")
                Dim conn As New LdapConnection()
                ' Neither its finalizer nor its connection's may run: in Mono's build of the library the
                ' first throws and the second blocks the process's exit over SSL. The socket closes at
                ' Dispose or with the process.
                GC.SuppressFinalize(conn)
                conn.SecureSocketLayer = (m_authenticationType And AuthenticationTypes.SecureSocketsLayer) <> 0
                If colon < 0 Then
                    ' With no port named, SSL goes to LDAP's SSL port and the rest to its plain one.
                    conn.Connect(m_server, If(conn.SecureSocketLayer, LdapConnection.DEFAULT_SSL_PORT, LdapConnection.DEFAULT_PORT))
                Else
                    conn.Connect(m_server.Substring(0, colon), Integer.Parse(m_server.Substring(colon + 1)))
                End If
                GC.SuppressFinalize(GetType(LdapConnection).GetField("conn", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(conn))
                Try
                    If Not String.IsNullOrEmpty(m_user) And (m_authenticationType And AuthenticationTypes.Anonymous) = 0 Then
                        conn.Bind(LdapConnection.Ldap_V3, m_user, m_password)
                    End If
                Catch
                    ' A refused bind leaves no connection open, as in the real one.
                    Close(conn)
                    Throw
                End Try
                ' Which attributes hold octet strings comes from the server's schema.
                m_octetStrings = New List(Of String)
                Dim schema As IEnumerator = conn.FetchSchema(conn.GetSchemaDN()).AttributeSchemas
                While schema.MoveNext()
                    Dim attribute As LdapAttributeSchema = CType(schema.Current, LdapAttributeSchema)
                    If attribute.SyntaxString = "1.3.6.1.4.1.1466.115.121.1.40" Then m_octetStrings.AddRange(attribute.Names)
                End While
                m_connection = conn
            End If
            Return m_connection
        End Function
    End Class

    Public Class DirectorySearcher
        Implements IDisposable
        Private ReadOnly m_searchRoot As DirectoryEntry
        Private m_filter As String = "(objectClass=*)"

        Public Sub New(ByVal searchRoot As DirectoryEntry)
            m_searchRoot = searchRoot
        End Sub

        Public Sub New(ByVal searchRoot As DirectoryEntry, ByVal filter As String)
            m_searchRoot = searchRoot
            m_filter = filter
        End Sub

        Public Property Filter() As String
            Get
                Return m_filter
            End Get
            Set(ByVal value As String)
                m_filter = value
            End Set
        End Property

        Public Function FindOne() As SearchResult
            Dim results As SearchResultCollection = FindAll()
            If results.Count = 0 Then Return Nothing
            Return results(0)
        End Function

        Public Function FindAll() As SearchResultCollection
            Return m_searchRoot.Search(m_filter)
        End Function

        ''' <summary>The search root is the caller's to dispose; the searcher holds nothing else.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResultCollection
        Inherits ObjectModel.Collection(Of SearchResult)
        Implements IDisposable

        ''' <summary>The results are read in full by the search; nothing stays open.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResult
        Private ReadOnly m_searchRoot As DirectoryEntry
        Private ReadOnly m_properties As PropertyCollection

        Friend Sub New(ByVal searchRoot As DirectoryEntry, ByVal properties As PropertyCollection)
            m_searchRoot = searchRoot
            m_properties = properties
        End Sub

        Public ReadOnly Property Properties() As PropertyCollection
            Get
                Return m_properties
            End Get
        End Property

        ''' <summary>The entry found, bound with the search root's credentials.</summary>
        Public Function GetDirectoryEntry() As DirectoryEntry
            Return m_searchRoot.Entry(m_properties.DN)
        End Function
    End Class

    ''' <summary>An entry's attributes by name (any case); also serves as a search result's.</summary>
    Public Class PropertyCollection
        Private ReadOnly m_values As New Dictionary(Of String, PropertyValueCollection)(StringComparer.OrdinalIgnoreCase)
        Friend ReadOnly DN As String
        Friend ReadOnly Changed As New List(Of String)

        Friend Sub New(ByVal entry As LdapEntry, ByVal octetStrings As List(Of String))
            DN = entry.DN
            For Each attribute As LdapAttribute In entry.getAttributeSet()
                Dim values As New PropertyValueCollection(Me, attribute.Name)
                If octetStrings.Exists(Function(n) String.Equals(n, attribute.Name, StringComparison.OrdinalIgnoreCase)) Then
                    For Each value As SByte() In attribute.ByteValueArray
                        Dim bytes(value.Length - 1) As Byte
                        Buffer.BlockCopy(value, 0, bytes, 0, value.Length)
                        values.Values.Add(bytes)
                    Next
                Else
                    values.Values.AddRange(attribute.StringValueArray)
                End If
                m_values(attribute.Name) = values
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal propertyName As String) As PropertyValueCollection
            Get
                If Not m_values.ContainsKey(propertyName) Then m_values(propertyName) = New PropertyValueCollection(Me, propertyName)
                Return m_values(propertyName)
            End Get
        End Property
    End Class

    Public Class PropertyValueCollection
        Private ReadOnly m_owner As PropertyCollection
        Private ReadOnly m_name As String
        Friend ReadOnly Values As New List(Of Object)

        Friend Sub New(ByVal owner As PropertyCollection, ByVal name As String)
            m_owner = owner
            m_name = name
        End Sub

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return Values(index)
            End Get
            Set(ByVal value As Object)
                Values(index) = value
                If Not m_owner.Changed.Contains(m_name) Then m_owner.Changed.Add(m_name)
            End Set
        End Property
    End Class

End Namespace
