Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports WindowsApplication2
Imports Xunit

' Part 002's forms against the ADAM stand-in and a copy of the shipped store.
Public Class WindowsApplication2Tests
    Implements IDisposable
    ''' <summary>
    ''' Alice's SID, found by searching the raw store XML, so the number of times it appears equals
    ''' the number of role memberships she holds.
    ''' </summary>
    Private Const AliceSid As String = "S-1-5-21-3623811015-3361044348-30300820-1101"
    Private ReadOnly m_store As String = Path.GetTempFileName()
    Private ReadOnly m_form As New AddUser

    Public Sub New()
        ' Overwrite is needed because GetTempFileName has already created an empty file at this
        ' path; xUnit builds a new instance per test, so each test edits its own copy.
        File.Copy("../../../../002_WindowsApplication2/AuthManXMLStore/mystore.xml", m_store, True)
        m_form.Show()
        Field(Of TextBox)(m_form, "txtadminpwd").Text = "admin"
        Field(Of TextBox)(m_form, "txtauthzstore").Text = "msxml://" & m_store
        ' Setup requires Button2's click, run with the store URL that points at the copy, to leave
        ' Messages empty.
        Assert.Empty(Messages(AddressOf Field(Of Button)(m_form, "Button2").PerformClick))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_form.Close()
        File.Delete(m_store)
    End Sub

    ''' <summary>
    ''' Role names and tab-prefixed member lines, in list order.
    ''' </summary>
    Private Function Roles() As String()
        Return Field(Of ListBox)(m_form, "ListBox2").Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    <Fact> Public Sub ConnectListsUsersAndRolesWithMembers()
        Dim users As ListBox = Field(Of ListBox)(m_form, "ListBox1")
        Assert.Equal(2, users.Items.Count)
        Assert.Contains("Name:alice", users.Items(0).ToString())
        Assert.Equal({"Reader", vbTab & "alice", "Manager", vbTab & "bob", vbTab & "BELNORIO\Administrator (Windows)"}, Roles())
    End Sub

    <Fact> Public Sub AddPutsTheSelectedUserIntoTheSelectedRole()
        Dim button As Button = Field(Of Button)(m_form, "Button1")
        Field(Of ListBox)(m_form, "ListBox1").SelectedIndex = 0
        ' Only a user is selected here, and the count checked below stays at 5.
        button.PerformClick()
        ' Index 1 is a member line, not a role, so this click adds nothing either.
        Field(Of ListBox)(m_form, "ListBox2").SelectedIndex = 1
        button.PerformClick()
        Assert.Equal(5, Roles().Length)
        ' Index 2 is "Manager", so alice is appended at index 5, after the existing items.
        Field(Of ListBox)(m_form, "ListBox2").SelectedIndex = 2
        button.PerformClick()
        Assert.Equal(vbTab & "alice", Roles()(5))
        ' Alice is now in Reader and Manager, so splitting on her SID gives 3 pieces, and 3 - 1 =
        ' 2.
        Assert.Equal(2, File.ReadAllText(m_store).Split({AliceSid}, StringSplitOptions.None).Length - 1)
    End Sub

    <Fact> Public Sub DeleteRemovesTheSelectedMemberOnly()
        ' MenuItem1 is a non-public instance property, so it is read through reflection.
        Dim menu As MenuItem = CType(GetType(AddUser).GetProperty("MenuItem1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_form), MenuItem)
        ' Index 0 is the "Reader" role line, so this click removes nothing and Reader stays.
        Field(Of ListBox)(m_form, "ListBox2").SelectedIndex = 0
        menu.PerformClick()
        Field(Of ListBox)(m_form, "ListBox2").SelectedIndex = 1
        menu.PerformClick()
        Assert.Equal({"Reader", "Manager", vbTab & "bob", vbTab & "BELNORIO\Administrator (Windows)"}, Roles())
        Assert.DoesNotContain(AliceSid, File.ReadAllText(m_store))
    End Sub

    <Fact> Public Sub DoubleClickShowsTheUsersSid()
        Dim users As ListBox = Field(Of ListBox)(m_form, "ListBox1")
        users.SelectedIndex = 0
        ' OnDoubleClick is protected, so it is invoked through reflection.
        GetType(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(users, {EventArgs.Empty})
        Assert.Equal(AliceSid, Field(Of TextBox)(m_form, "txtSID").Text)
    End Sub

    <Fact> Public Sub TestbindShowsCountAndFlagsOrTheServersError()
        Dim form As New testbind
        form.Show()
        Dim connect As Action = AddressOf Field(Of Button)(form, "Button1").PerformClick
        Field(Of CheckBox)(form, "CheckBox1").Checked = True
        Field(Of CheckBox)(form, "Ch_Secure").Checked = True
        Field(Of CheckBox)(form, "Ch_ServerBind").Checked = True
        Assert.Equal({"2", "Secure, ServerBind"}, Messages(connect))
        Field(Of TextBox)(form, "txtadminpwd").Text = "wrong"
        Assert.Equal({"Invalid Credentials"}, Messages(connect))
        Field(Of CheckBox)(form, "CheckBox1").Checked = False
        ' With CheckBox1 cleared, the wrong password no longer stops the count and flags from
        ' being reported.
        Assert.Equal({"2", "Secure, ServerBind"}, Messages(connect))
        form.Close()
    End Sub
End Class
