Option Strict On
Option Explicit On 

Imports System.Security.Principal
Imports System.DirectoryServices

''' <summary>
''' Summary description for AdamIdentity.
''' </summary>
Public Class AdamIdentity
    Implements IIdentity
#Region " IMPLEMENTATION : IIdentity "
    Private ReadOnly m_name As String
    Private ReadOnly m_AdamUserDirectoryEntry As DirectoryEntry
#End Region ' IMPLEMENTATION : IIdentity

#Region " PUBLIC INTERFACE "
    ''' <summary>
    ''' This is the default property, meaning it's 
    ''' accessible thru the Me("") syntax.
    ''' 
    ''' This is used here as a demonstration that you can access
    ''' at runtime information from ADAM by just using the
    ''' Me("ADAM_field_name") syntax.
    ''' 
    ''' Sample usage: Me("ServerStatus") where the ADAM_field_name 
    ''' is ServerStatus. 
    ''' </summary>
    ''' <param name="key">LDAP Display Name of the desired ADAM Property</param>
    ''' <returns>The Value of the corresponding property</returns>
    Default Public Property Personalization(ByVal key As String) As Object
        Get
            Dim searcher As New DirectorySearcher(Me.m_AdamUserDirectoryEntry, "(CN=" & key & ")")
            Dim result As SearchResult = searcher.FindOne
            If Not result Is Nothing Then
                Return result.GetDirectoryEntry.Properties("SS-personalizationattr")(0)
            Else
                Throw New System.Exception(key & " not found")
            End If
        End Get
        Set(ByVal value As Object)
            Dim searcher As New DirectorySearcher(Me.m_AdamUserDirectoryEntry, "(CN=" & key & ")")
            Dim result As SearchResult = searcher.FindOne
            If Not result Is Nothing Then
                Dim entry As DirectoryEntry = result.GetDirectoryEntry
                entry.Properties("SS-personalizationattr")(0) = value
                entry.CommitChanges()
            Else
                Throw New System.Exception(key & " not found")
            End If
        End Set
    End Property
#End Region ' PUBLIC INTERFACE

#Region " CONSTRUCTOR "
    Friend Sub New(ByVal p_name As String, ByVal p_AdamUserDirectoryEntry As DirectoryEntry)
        Me.m_name = p_name
        Me.m_AdamUserDirectoryEntry = p_AdamUserDirectoryEntry
    End Sub
#End Region ' CONSTRUCTOR

#Region " IMPLEMENTATION MEMBERS DELEGATION "
    Public ReadOnly Property AuthenticationType() As String Implements System.Security.Principal.IIdentity.AuthenticationType
        Get
            Return "ADAM"
        End Get
    End Property

    Public ReadOnly Property IsAuthenticated() As Boolean Implements System.Security.Principal.IIdentity.IsAuthenticated
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements System.Security.Principal.IIdentity.Name
        Get
            Return Me.m_name
        End Get
    End Property
#End Region ' IMPLEMENTATION MEMBERS DELEGATION

End Class ' AdamIdentity
