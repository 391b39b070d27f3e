Option Strict On
Option Explicit On 

Imports System.Security.Principal
Imports System.Runtime.InteropServices

''' <summary>
''' Provides Role Check with ADAM AZMAN.
''' </summary>
Public Class AdamPrincipal
    Implements System.Security.Principal.IPrincipal

    Private Shared m_app As Microsoft.Interop.Security.AzRoles.IAzApplication
    Private Shared m_store As Microsoft.Interop.Security.AzRoles.AzAuthorizationStoreClass

    Private ReadOnly m_IAzClientContext As Microsoft.Interop.Security.AzRoles.IAzClientContext
    Private m_Identity As AdamIdentity
    Private m_roles As Object() ' could be live 4 login session


    Shared Sub New()
        ' Authorization Store Version
        Dim authZStorePath As Object = Configuration.ConfigurationSettings.AppSettings("AuthZStorePath")
        If authZStorePath Is Nothing Then Throw New System.Exception("Can't find AuthZStorePath in the config file")

        Dim authZStore As New Microsoft.Interop.Security.AzRoles.AzAuthorizationStoreClass
        authZStore.Initialize(0, authZStorePath.ToString, Nothing)
        m_store = authZStore

        'this is working on ADAM AZMAN Store
        m_app = authZStore.OpenApplication("app1", Nothing)
    End Sub

    Private Sub New(ByVal p_AdamIdentity As AdamIdentity, ByVal p_IAzClientContext As Microsoft.Interop.Security.AzRoles.IAzClientContext, ByVal p_roles As Object())
        Me.m_roles = p_roles
        Me.m_IAzClientContext = p_IAzClientContext
        Me.m_Identity = p_AdamIdentity
    End Sub

    ''' <summary>
    ''' Low Level Role Check API for AZMAN Role Based Authorization
    ''' </summary>
    ''' <param name="p_operations">Array of Operations desired. Ex: {"OpenMenu", "DeleteRecord"}</param>
    ''' <param name="p_objectname">This parameter is usefull if you want more conntextual authorization.
    ''' </param>
    ''' <returns>
    ''' It returns True if all the desired operations are authorized, false if  even one is not authorized.
    ''' </returns>
    ''' <example>
    ''' Dim canDeleteAndOpenMenu As Boolean = me.Page.User.AccessCheck(New Object() {"DeleteRecord", "OpenMenu"} )
    ''' </example>
    ''' <remarks>
    ''' </remarks>
    Public Function AccessCheck(ByVal p_operations As Object(), Optional ByVal p_objectname As String = "Unspecified") As Boolean
        Dim results As Object()
        Dim scopenames As Object() = New Object() {""}
        results = CType(Me.m_IAzClientContext.AccessCheck( _
                                    p_objectname, _
                                    scopenames, _
                                    p_operations), Object())
        For Each result As Object In results
            If CInt(result) <> 0 Then
                Return False
            End If
        Next
        Return True
    End Function

    Private Shared Function pf_makeFullDN(ByVal p_Name As Object) As String
        Dim FullAdamUserStructure As Object = Configuration.ConfigurationSettings.AppSettings("FullAdamUserStructure")
        If FullAdamUserStructure Is Nothing Then Throw New System.Exception("Can't find FullAdamUserStructure in the config file")
        Return String.Format(FullAdamUserStructure.ToString, p_Name)
    End Function

    Private Shared Function pf_escapeLdapFilter(ByVal p_value As String) As String
        If p_value Is Nothing Then Return Nothing
        Return p_value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(ChrW(0), "\00")
    End Function

    ''' <summary>
    ''' Login - to connect and verify user logon info at ADAM Instance
    ''' </summary>
    ''' <param name="p_Name"></param>
    ''' <param name="p_PWD"></param>
    ''' <returns></returns>
    Public Shared Function Login(ByVal p_Name As String, ByVal p_PWD As String) As AdamPrincipal
        Dim adamRoot As DirectoryEntry = Nothing
        Dim searcher As DirectorySearcher = Nothing
        Try
            ' Get the root of ADAM
            Dim adamRootString As Object = Configuration.ConfigurationSettings.AppSettings("ADAMPath")
            If adamRootString Is Nothing Then Throw New System.Exception("Can't find ADAMPath in the config file")
            ' The user's password goes over SSL, to the SSL port of the server that ADAMPath names.
            adamRoot = New DirectoryEntry(adamRootString.ToString, pf_makeFullDN(p_Name), p_PWD, AuthenticationTypes.SecureSocketsLayer)

            ' Find the user that we're looking for
            searcher = New DirectorySearcher(adamRoot)
            searcher.Filter = "(&(objectClass=user)(name=" & pf_escapeLdapFilter(p_Name) & "))"
            Dim result As SearchResult = searcher.FindOne
            If result Is Nothing Then
                Throw New System.Exception("Critical Error, Couldn't find logged user")
            End If

            ' Load the user's SID so we can lookup the security information
            ' which is stored in the domain store.
            Dim sidBytes As Byte() = CType(result.Properties("objectSID")(0), Byte())
            Dim sidIntPtr As IntPtr = Marshal.AllocHGlobal(sidBytes.Length)
            Marshal.Copy(sidBytes, 0, sidIntPtr, sidBytes.Length)
            Dim NumberSID As String
            pf_ConvertSidToStringSid(sidIntPtr, NumberSID)
            Marshal.FreeHGlobal(sidIntPtr)

            '   Initialize the Client Context from the SID
            Dim context As Microsoft.Interop.Security.AzRoles.IAzClientContext = m_app.InitializeClientContextFromStringSid(NumberSID, 1)
            ' Load the group memberships
            Dim roles As Object() = CType(context.GetRoles(Nothing), Object())

            ' Create the principal from the IAzClientContext
            Return New AdamPrincipal(New AdamIdentity(p_Name, result.GetDirectoryEntry), context, roles)
        Catch ex As System.Exception
            Throw New System.Exception("Login Failed")
        Finally
            ' The identity keeps an entry of its own; the root's connection closes here.
            If Not searcher Is Nothing Then searcher.Dispose()
            If Not adamRoot Is Nothing Then adamRoot.Dispose()
        End Try
    End Function

#Region " IMPLEMENT : System.Security.Principal.IPrincipal "
    ''' <summary>
    ''' Contains Name Info 
    ''' and Exposing ability to store/retrieve Personalization Accemblies
    ''' </summary>
    Public ReadOnly Property Identity() As System.Security.Principal.IIdentity Implements System.Security.Principal.IPrincipal.Identity
        Get
            Return Me.m_Identity
        End Get
    End Property

    ''' <summary>
    ''' Checks whether this Popincal has the desired role
    ''' 
    ''' Authenticate becomes Authorize
    ''' </summary>
    ''' <param name="role">the Role Name to be checked like a Group</param>
    ''' <returns>True if you have it, false if you don't</returns>
    Public Function IsInRole(ByVal role As String) As Boolean Implements System.Security.Principal.IPrincipal.IsInRole
        Return Array.IndexOf(Me.m_roles, role) >= 0
    End Function

#End Region ' IMPLEMENT : System.Security.Principal.IPrincipal

#Region " UNMANAGED API WRAPPER : CALLING IT DIRECTLY "
    Private Declare Auto Function pf_ConvertSidToStringSid Lib "advapi32.dll" Alias "ConvertSidToStringSid" ( _
ByVal pSID As IntPtr, _
<[In](), Out(), MarshalAs(UnmanagedType.LPTStr)> ByRef pStringSid As String) As Boolean

#End Region ' UNMANAGED API WRAPPER : CALLING IT DIRECTLY

End Class ' AdamPrincipal
