Imports System.DirectoryServices
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Principal.SecurityIdentifier

Imports Microsoft.Interop.Security.AzRoles

Public Class AddUser
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declares the advapi32 call that turns a binary SID, passed as a pointer, into its string
    ''' form; the string comes back through the ByRef argument, and the Boolean result is not
    ''' checked at the call site.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DllImport("advapi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
    Public Shared Function ConvertSidToStringSid(ByVal pSID As IntPtr, <System.Runtime.InteropServices.In(), System.Runtime.InteropServices.Out(), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPTStr)> ByRef pStringSid As String) As Boolean
    End Function

    ''' <summary>
    ''' Set by Button2_Click; the other handlers use it, so Button2 must run first or they fail on
    ''' Nothing.
    ''' </summary>
    Private m_app As IAzApplication
    Private m_store As AzAuthorizationStoreClass

    ''' <summary>
    ''' One user found by the LDAP search; its SID string is what Button1_Click adds to a role.
    ''' </summary>
    Private Class userinfo
        Public SID As String
        Public name As String
        Public distinguishedname As String
        Public Overrides Function ToString() As String
            Return "Distinguished Name  :" + distinguishedname + " Name:" + name
        End Function
    End Class


    ''' <summary>
    ''' A role row in ListBox2; roleid is the role's position in m_app.Roles when the list was
    ''' built, counting from 1, and Button1_Click passes it to Roles.Item.
    ''' </summary>
    Public Class authzroleinfo
        Public rolename As String
        Public roleid As Integer

        Public Overrides Function ToString() As String
            Return rolename
        End Function

    End Class

    ''' <summary>
    ''' A member row in ListBox2, kept with the role it came from so MenuItem1_Click can delete it.
    ''' </summary>
    Private Class HelperUser
        Public mParentIAzRole As IAzRole
        Public mUser As String
        Public SID As String

        ''' <summary>
        ''' The leading tab indents members under their role, and Button1_Click uses it to tell
        ''' member rows from role rows.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return vbTab + mUser
        End Function
    End Class

    ''' <summary>
    ''' Maps SID strings to directory names; filled by Button2_Click and read by pf_matchSID.
    ''' </summary>
    Private m_SIDNAMEHashtable As Hashtable = New Hashtable

#Region " Codice generato da Progettazione Windows Form "

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent()

    End Sub

#End Region


    ''' <summary>
    ''' Returns the directory name when the SID was found by the last search; otherwise it takes
    ''' MembersName at the same index l_c as the SID in Members, so both collections must keep the
    ''' same order.
    ''' </summary>
    Private Function pf_matchSID(ByVal p_SID As String, ByVal l_c As Integer, ByVal p_IAzRole As IAzRole) As String
        If m_SIDNAMEHashtable.ContainsKey(p_SID) Then
            Return m_SIDNAMEHashtable(p_SID).ToString()
        Else
            Return (p_IAzRole.MembersName(l_c) + " (Windows)")
        End If
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Cleared first, because Hashtable.Add below throws on a key it already holds when the
        ' search is run again.
        Me.m_SIDNAMEHashtable.Clear()
        Dim entry As DirectoryEntry = New DirectoryEntry( _
                                        "LDAP://" + txtsrvname.Text + ":" + txtport.Text + "/" + txtapplicationDN.Text, _
                                        txtadminuser.Text, txtadminpwd.Text, AuthenticationTypes.None)


        Dim searcher As DirectorySearcher = New DirectorySearcher(entry)

        searcher.Filter = "(objectClass=user)"

        Dim result As SearchResult
        Me.ListBox1.Items.Clear()
        Dim found As SearchResultCollection = searcher.FindAll
        For Each result In found
            ' objectSID is raw bytes, and the API wants a pointer, so the bytes are copied into
            ' unmanaged memory and freed once converted.
            Dim rawSID As Byte() = result.Properties("objectSID").Item(0)
            Dim ptr As IntPtr = AllocHGlobal(rawSID.Length)
            Copy(rawSID, 0, ptr, rawSID.Length)
            Dim sid As String
            ConvertSidToStringSid(ptr, sid)
            FreeHGlobal(ptr)
            Dim ls_user = New userinfo
            ls_user.SID = sid
            ls_user.name = CType(result.Properties("name").Item(0), String)
            ls_user.distinguishedname = CType(result.Properties("distinguishedname").Item(0), String)
            Me.ListBox1.Items.Add(ls_user)

            ' Add throws if two results carry the same SID.
            Me.m_SIDNAMEHashtable.Add(sid, result.Properties("name").Item(0))
        Next
        ' The results, the searcher and the entry's connection are released once the users are listed.
        found.Dispose()
        searcher.Dispose()
        entry.Dispose()

        m_store = New AzAuthorizationStoreClass()


        ' The store URL comes from txtauthzstore, which AddUser_Load fills with a default.
        m_store.Initialize(0, txtauthzstore.Text, Nothing)

        ' open the application
        m_app = m_store.OpenApplication((txtappname.Text), Nothing)


        pf_refreshAuthzUsers()

    End Sub

    ''' <summary>
    ''' Rebuilds ListBox2 as each role row followed by its member rows, for example role 1, its
    ''' members, then role 2.
    ''' </summary>
    Private Sub pf_refreshAuthzUsers()

        Me.ListBox2.Items.Clear()
        Dim l_nextid As Integer = 1
        For Each l_IAzRole As IAzRole In m_app.Roles
            Dim l_Role = New authzroleinfo
            l_Role.rolename = l_IAzRole.Name
            l_Role.roleid = l_nextid
            Me.ListBox2.Items.Add(l_Role)

            Dim l_user As String
            Dim l_c As Integer = 0

            ' l_c counts the members so pf_matchSID can read the matching name by position.
            For Each l_user In l_IAzRole.Members
                Dim l_HelperUser = New HelperUser()
                l_HelperUser.SID = l_user
                l_HelperUser.mUser = pf_matchSID(l_user, l_c, l_IAzRole)
                l_HelperUser.mParentIAzRole = l_IAzRole
                Me.ListBox2.Items.Add(l_HelperUser)
                l_c = l_c + 1
            Next
            l_nextid = l_nextid + 1
        Next
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Try

            If Me.ListBox2.SelectedItems.Count = 0 Then
                Return
            End If

            ' A tab prefix means a member row is selected, and a user can only be added to a role
            ' row.
            If Me.ListBox2.SelectedItems.Item(0).ToString().StartsWith(vbTab) Then

                ' do not allow this...

                Return
                ' a user cannot be added to the "Helperuser" object
            End If

            If Me.ListBox1.SelectedItems.Count = 0 Then
                Return
            End If

            ' This cast works because member rows were already turned away above.
            Dim l_authzroleinfo As authzroleinfo = CType(Me.ListBox2.SelectedItems.Item(0), authzroleinfo)
            ' resolve the role object
            Dim l_Role As Microsoft.Interop.Security.AzRoles.IAzRole = CType(m_app.Roles.Item(l_authzroleinfo.roleid), Microsoft.Interop.Security.AzRoles.IAzRole)

            Dim l_userinfo As userinfo = CType(Me.ListBox1.SelectedItems.Item(0), userinfo)
            ' AddMember only changes the role in memory; Submit(0) writes the change to the store.
            l_Role.AddMember(l_userinfo.SID)
            l_Role.Submit(0)

        Catch ex As Exception
            ' Errors are shown, and the list is still refreshed afterwards.
            MessageBox.Show(ex.Message)
        End Try

        pf_refreshAuthzUsers()


    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        If Me.ListBox1.SelectedItems.Count = 0 Then
            Return
        End If
        ' Double-clicking a user shows its SID string in txtSID.
        Me.txtSID.Text = CType(Me.ListBox1.SelectedItems.Item(0), userinfo).SID
    End Sub

    Private Sub ListBox2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDown
        ' bring up a menu to delete the user from the role
        If e.Button = MouseButtons.Right Then
            ' The context menu's delete item acts on the item already selected in ListBox2.
            Me.ContextMenu1.Show(Me.ListBox2, New Point(e.X, e.Y))
        End If

    End Sub

    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup

    End Sub

    Private Sub MenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem1.Click
        If Me.ListBox2.SelectedItems.Count = 0 Then
            Return
        End If

        ' Role rows are skipped, so whatever is left is a HelperUser.
        If TypeOf (Me.ListBox2.SelectedItems.Item(0)) Is authzroleinfo Then
            ' do not allow to delete the role!
            Return
        End If

        Dim l_HelperUser As HelperUser = CType(Me.ListBox2.SelectedItems.Item(0), HelperUser)
        Dim l_Role As Microsoft.Interop.Security.AzRoles.IAzRole = l_HelperUser.mParentIAzRole

        ' Removes the member by the SID string stored when the list was built, then Submit(0)
        ' saves the change.
        l_Role.DeleteMember(l_HelperUser.SID)
        l_Role.Submit(0)
        pf_refreshAuthzUsers()
    End Sub

    Private Sub AddUser_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Default msxml store path: an XML file two folders above the folder that holds the
        ' executable.
        txtauthzstore.Text = "msxml://" + System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location) + "\..\..\AuthManXMLStore\mystore.xml"
    End Sub
End Class
