Imports System.DirectoryServices
Public Class testbind
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Combines the integer Tags of the checked boxes with bitwise Or, so Tags 1 and 2 give 3 and
    ''' no checked boxes gives 0; a non-numeric Tag makes Integer.Parse throw.
    ''' </summary>
    Private Function pf_prepareflag() As Integer
        Dim Retval As Integer = 0
        If Ch_None.Checked = True Then
            Retval = Retval Or Integer.Parse(Ch_None.Tag.ToString)
        End If
        If Ch_Encryption.Checked = True Then
            Retval = Retval Or Integer.Parse(Ch_Encryption.Tag.ToString)
        End If
        If Ch_Anonymous.Checked = True Then
            Retval = Retval Or Integer.Parse(Ch_Anonymous.Tag.ToString)
        End If
        If Ch_Secure.Checked = True Then
            Retval = Retval Or Integer.Parse(Ch_Secure.Tag.ToString)
        End If
        If Ch_ServerBind.Checked = True Then
            Retval = Retval Or Integer.Parse(Ch_ServerBind.Tag.ToString)
        End If
        Return Retval
    End Function

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim myentry As DirectoryEntry
        Dim mysearcher As System.DirectoryServices.DirectorySearcher
        Dim myrslt As System.DirectoryServices.SearchResultCollection
        Try
            ' When unchecked, Nothing is passed for user name and password, so no explicit
            ' credentials are supplied.
            If CheckBox1.Checked = True Then
                myentry = New DirectoryEntry("LDAP://" & txtsrvname.Text & ":" & txtport.Text & "/" & txtapplicationDN.Text, _
                                                          txtadminuser.Text, txtadminpwd.Text, CType(pf_prepareflag(), System.DirectoryServices.AuthenticationTypes))
            Else
                myentry = New DirectoryEntry("LDAP://" & txtsrvname.Text & ":" & txtport.Text & "/" & txtapplicationDN.Text, _
                                                          Nothing, Nothing, CType(pf_prepareflag(), System.DirectoryServices.AuthenticationTypes))
            End If
            mysearcher = New System.DirectoryServices.DirectorySearcher(myentry)
            mysearcher.Filter = "(objectClass=user)"
            ' DirectoryEntry connects lazily, so a wrong server, port, DN or credentials usually
            ' first throws here and lands in the Catch.
            myrslt = mysearcher.FindAll()
            MessageBox.Show(myrslt.Count.ToString())
            MessageBox.Show(myentry.AuthenticationType.ToString())
        Catch ex As Exception
            MessageBox.Show(ex.Message)

        Finally
            ' Released whether the search worked or threw, so no connection stays open per click.
            If Not myrslt Is Nothing Then myrslt.Dispose()
            If Not mysearcher Is Nothing Then mysearcher.Dispose()
            If Not myentry Is Nothing Then myentry.Dispose()
        End Try
    End Sub

    Private Sub testbind_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
