Partial Class AddUser
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'Richiesto da Progettazione Windows Form
    'Può essere modificato utilizzando Progettazione Windows Form.  
    'Non modificarlo mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.txtSID = New System.Windows.Forms.TextBox()
        Me.ListBox1 = New System.Windows.Forms.ListBox()
        Me.ListBox2 = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtsrvname = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtport = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtapplicationDN = New System.Windows.Forms.TextBox()
        Me.txtadminuser = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtadminpwd = New System.Windows.Forms.TextBox()
        Me.txtauthzstore = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtappname = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(368, 200)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(288, 40)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Add the selected ADAM's user SID to the selected Auhtorization manager Role"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(8, 8)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(216, 32)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "Connect"
        '
        'txtSID
        '
        Me.txtSID.Enabled = False
        Me.txtSID.Location = New System.Drawing.Point(8, 216)
        Me.txtSID.Name = "txtSID"
        Me.txtSID.Size = New System.Drawing.Size(352, 20)
        Me.txtSID.TabIndex = 3
        Me.txtSID.Text = "S-1-9-1-1"
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(8, 248)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(552, 121)
        Me.ListBox1.TabIndex = 4
        '
        'ListBox2
        '
        Me.ListBox2.Location = New System.Drawing.Point(576, 248)
        Me.ListBox2.Name = "ListBox2"
        Me.ListBox2.Size = New System.Drawing.Size(288, 121)
        Me.ListBox2.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 200)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(208, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "SID of selected ADAM user"
        '
        'txtsrvname
        '
        Me.txtsrvname.Location = New System.Drawing.Point(240, 24)
        Me.txtsrvname.Name = "txtsrvname"
        Me.txtsrvname.Size = New System.Drawing.Size(152, 20)
        Me.txtsrvname.TabIndex = 8
        Me.txtsrvname.Text = "localhost"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(240, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "host"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(400, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "port"
        '
        'txtport
        '
        Me.txtport.Location = New System.Drawing.Point(400, 24)
        Me.txtport.Name = "txtport"
        Me.txtport.Size = New System.Drawing.Size(152, 20)
        Me.txtport.TabIndex = 10
        Me.txtport.Text = "2389"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(240, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "Application Directory Name"
        '
        'txtapplicationDN
        '
        Me.txtapplicationDN.Location = New System.Drawing.Point(240, 64)
        Me.txtapplicationDN.Name = "txtapplicationDN"
        Me.txtapplicationDN.Size = New System.Drawing.Size(264, 20)
        Me.txtapplicationDN.TabIndex = 12
        Me.txtapplicationDN.Text = "DC=MyAppXX,DC=BELNORIO,DC=COM"
        '
        'txtadminuser
        '
        Me.txtadminuser.Location = New System.Drawing.Point(8, 112)
        Me.txtadminuser.Name = "txtadminuser"
        Me.txtadminuser.Size = New System.Drawing.Size(368, 20)
        Me.txtadminuser.TabIndex = 14
        Me.txtadminuser.Text = "CN=Admin,CN=Users,DC=MyAppXX,DC=BELNORIO,DC=COM"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 96)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Admin User name"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(392, 96)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 16)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Admin PWD"
        '
        'txtadminpwd
        '
        Me.txtadminpwd.Location = New System.Drawing.Point(392, 112)
        Me.txtadminpwd.Name = "txtadminpwd"
        Me.txtadminpwd.Size = New System.Drawing.Size(184, 20)
        Me.txtadminpwd.TabIndex = 16
        Me.txtadminpwd.Text = "<password>"
        '
        'txtauthzstore
        '
        Me.txtauthzstore.Location = New System.Drawing.Point(8, 160)
        Me.txtauthzstore.Name = "txtauthzstore"
        Me.txtauthzstore.Size = New System.Drawing.Size(544, 20)
        Me.txtauthzstore.TabIndex = 18
        Me.txtauthzstore.Text = "msxml://H:\training\articoli\vsmag\ADAMAuth\Code\AuthManXMLStore\mystore.xml"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 144)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(152, 16)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Authz Store"
        '
        'txtappname
        '
        Me.txtappname.Location = New System.Drawing.Point(568, 160)
        Me.txtappname.Name = "txtappname"
        Me.txtappname.Size = New System.Drawing.Size(104, 20)
        Me.txtappname.TabIndex = 20
        Me.txtappname.Text = "app1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(568, 144)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Application name"
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.Text = "Delete User From Authz"
        '
        'AddUser
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 389)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtappname)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtauthzstore)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtadminpwd)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtadminuser)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtapplicationDN)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtport)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtsrvname)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ListBox2)
        Me.Controls.Add(Me.ListBox1)
        Me.Controls.Add(Me.txtSID)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Name = "AddUser"
        Me.Text = "Add ADAM User"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents ListBox2 As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtsrvname As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtport As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtadminpwd As System.Windows.Forms.TextBox
    Friend WithEvents txtapplicationDN As System.Windows.Forms.TextBox
    Friend WithEvents txtadminuser As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtauthzstore As System.Windows.Forms.TextBox
    Friend WithEvents txtappname As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSID As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
End Class
