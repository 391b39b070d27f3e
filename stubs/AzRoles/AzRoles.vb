' Stand-in for Authorization Manager (Microsoft.Interop.Security.AzRoles, a COM library): only the
' members the parts call, over an msxml:// store file laid out as AzMan's XML store
' (AzAdminManager / AzApplication / AzOperation with OperationID / AzRole with OperationLink and
' Member SIDs; a Member's optional Name attribute is the name the store holds for it).
Imports System.Collections.Generic
Imports System.Xml

Public Interface IAzApplication
    ReadOnly Property Roles() As IAzRoles
    Function InitializeClientContextFromStringSid(ByVal SidString As String, ByVal lOptions As Integer, Optional ByVal varReserved As Object = Nothing) As IAzClientContext
End Interface

Public Interface IAzRoles
    Inherits IEnumerable
    ''' <summary>Counts from 1, as COM collections do.</summary>
    ReadOnly Property Item(ByVal index As Integer) As Object
End Interface

Public Interface IAzRole
    ReadOnly Property Name() As String
    ReadOnly Property Members() As Object
    ReadOnly Property MembersName() As Object
    Sub AddMember(ByVal bstrProp As String, Optional ByVal varReserved As Object = Nothing)
    Sub DeleteMember(ByVal bstrProp As String, Optional ByVal varReserved As Object = Nothing)
    Sub Submit(Optional ByVal lFlags As Integer = 0, Optional ByVal varReserved As Object = Nothing)
End Interface

Public Interface IAzClientContext
    Function GetRoles(Optional ByVal bstrScopeName As String = "") As Object
    Function AccessCheck(ByVal bstrObjectName As String, ByVal varScopeNames As Object, ByVal varOperations As Object) As Object
End Interface

Public Class AzAuthorizationStoreClass
    Private m_path As String
    Private m_store As XmlDocument

    Public Sub Initialize(ByVal lFlags As Integer, ByVal bstrPolicyURL As String, Optional ByVal varReserved As Object = Nothing)
        m_path = bstrPolicyURL.Replace("msxml://", "").Replace("\", "/")
        m_store = New XmlDocument
        m_store.Load(m_path)
    End Sub

    Public Function OpenApplication(ByVal bstrApplicationName As String, Optional ByVal varReserved As Object = Nothing) As IAzApplication
        Dim app As XmlElement = CType(m_store.SelectSingleNode("/AzAdminManager/AzApplication[@Name='" & bstrApplicationName & "']"), XmlElement)
        ' A missing application gives an ArgumentException here; AzMan reports it as a COM error.
        If app Is Nothing Then Throw New ArgumentException("Application " & bstrApplicationName & " not found in " & m_path)
        Return New AzApplication(app, m_path)
    End Function

    Private Class AzApplication
        Implements IAzApplication, IAzRoles

        Private ReadOnly m_app As XmlElement
        Private ReadOnly m_path As String

        Public Sub New(ByVal app As XmlElement, ByVal path As String)
            m_app = app
            m_path = path
        End Sub

        Private Function RoleList() As List(Of IAzRole)
            Dim list As New List(Of IAzRole)
            For Each role As XmlElement In m_app.SelectNodes("AzRole")
                list.Add(New AzRole(role, m_path))
            Next
            Return list
        End Function

        Public ReadOnly Property Roles() As IAzRoles Implements IAzApplication.Roles
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As Object Implements IAzRoles.Item
            Get
                Return RoleList()(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return RoleList().GetEnumerator()
        End Function

        Public Function InitializeClientContextFromStringSid(ByVal SidString As String, ByVal lOptions As Integer, Optional ByVal varReserved As Object = Nothing) As IAzClientContext Implements IAzApplication.InitializeClientContextFromStringSid
            Return New AzClientContext(m_app, SidString)
        End Function
    End Class

    Private Class AzRole
        Implements IAzRole

        Private ReadOnly m_role As XmlElement
        Private ReadOnly m_path As String

        Public Sub New(ByVal role As XmlElement, ByVal path As String)
            m_role = role
            m_path = path
        End Sub

        Public ReadOnly Property Name() As String Implements IAzRole.Name
            Get
                Return m_role.GetAttribute("Name")
            End Get
        End Property

        Public ReadOnly Property Members() As Object Implements IAzRole.Members
            Get
                Dim sids As New List(Of Object)
                For Each member As XmlElement In m_role.SelectNodes("Member")
                    sids.Add(member.InnerText)
                Next
                Return sids.ToArray()
            End Get
        End Property

        Public ReadOnly Property MembersName() As Object Implements IAzRole.MembersName
            Get
                Dim names As New List(Of Object)
                For Each member As XmlElement In m_role.SelectNodes("Member")
                    names.Add(If(member.HasAttribute("Name"), member.GetAttribute("Name"), member.InnerText))
                Next
                Return names.ToArray()
            End Get
        End Property

        Public Sub AddMember(ByVal bstrProp As String, Optional ByVal varReserved As Object = Nothing) Implements IAzRole.AddMember
            m_role.AppendChild(m_role.OwnerDocument.CreateElement("Member")).InnerText = bstrProp
        End Sub

        Public Sub DeleteMember(ByVal bstrProp As String, Optional ByVal varReserved As Object = Nothing) Implements IAzRole.DeleteMember
            Dim member As XmlNode = m_role.SelectSingleNode("Member[.='" & bstrProp & "']")
            If member IsNot Nothing Then m_role.RemoveChild(member)
        End Sub

        Public Sub Submit(Optional ByVal lFlags As Integer = 0, Optional ByVal varReserved As Object = Nothing) Implements IAzRole.Submit
            ' Saves the whole store document, so pending edits to any role are written too;
            ' AzMan's Submit persists only the object it is called on.
            m_role.OwnerDocument.Save(m_path)
        End Sub
    End Class

    Private Class AzClientContext
        Implements IAzClientContext

        Private ReadOnly m_roles As XmlNodeList

        Public Sub New(ByVal app As XmlElement, ByVal sid As String)
            ' Picks only roles that list this exact SID as a Member, and lOptions is ignored;
            ' AzMan also counts roles reached through groups the SID belongs to.
            m_roles = app.SelectNodes("AzRole[Member='" & sid & "']")
        End Sub

        Public Function GetRoles(Optional ByVal bstrScopeName As String = "") As Object Implements IAzClientContext.GetRoles
            Dim names As New List(Of Object)
            For Each role As XmlElement In m_roles
                names.Add(role.GetAttribute("Name"))
            Next
            Return names.ToArray()
        End Function

        ''' <returns>0 for each operation (a name or an OperationID) that a role grants, 5 (access denied) otherwise.</returns>
        Public Function AccessCheck(ByVal bstrObjectName As String, ByVal varScopeNames As Object, ByVal varOperations As Object) As Object Implements IAzClientContext.AccessCheck
            Dim results As New List(Of Object)
            For Each operation As Object In CType(varOperations, IEnumerable)
                Dim granted As Boolean = False
                For Each role As XmlElement In m_roles
                    ' Only a role's direct OperationLink entries grant here; AzMan also grants
                    ' operations reached through the role's tasks.
                    For Each link As XmlElement In role.SelectNodes("OperationLink")
                        Dim op As XmlNode = role.ParentNode.SelectSingleNode("AzOperation[@Guid='" & link.InnerText & "']")
                        If op IsNot Nothing AndAlso (op.Attributes("Name").Value = operation.ToString() Or op.SelectSingleNode("OperationID").InnerText = operation.ToString()) Then granted = True
                    Next
                Next
                results.Add(If(granted, 0, 5))
            Next
            Return results.ToArray()
        End Function
    End Class
End Class
