Partial Class testbind
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtadminpwd As System.Windows.Forms.TextBox
    Friend WithEvents txtadminuser As System.Windows.Forms.TextBox
    Friend WithEvents txtapplicationDN As System.Windows.Forms.TextBox
    Friend WithEvents txtport As System.Windows.Forms.TextBox
    Friend WithEvents txtsrvname As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Ch_None As System.Windows.Forms.CheckBox
    Friend WithEvents Ch_Secure As System.Windows.Forms.CheckBox
    Friend WithEvents Ch_ServerBind As System.Windows.Forms.CheckBox
    Friend WithEvents Ch_Encryption As System.Windows.Forms.CheckBox
    Friend WithEvents Ch_Anonymous As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.txtadminpwd = New System.Windows.Forms.TextBox()
        Me.txtadminuser = New System.Windows.Forms.TextBox()
        Me.txtapplicationDN = New System.Windows.Forms.TextBox()
        Me.txtport = New System.Windows.Forms.TextBox()
        Me.txtsrvname = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Ch_None = New System.Windows.Forms.CheckBox()
        Me.Ch_Secure = New System.Windows.Forms.CheckBox()
        Me.Ch_ServerBind = New System.Windows.Forms.CheckBox()
        Me.Ch_Encryption = New System.Windows.Forms.CheckBox()
        Me.Ch_Anonymous = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtadminpwd
        '
        Me.txtadminpwd.Location = New System.Drawing.Point(16, 168)
        Me.txtadminpwd.Name = "txtadminpwd"
        Me.txtadminpwd.Size = New System.Drawing.Size(184, 20)
        Me.txtadminpwd.TabIndex = 26
        Me.txtadminpwd.Text = "admin"
        '
        'txtadminuser
        '
        Me.txtadminuser.Location = New System.Drawing.Point(16, 120)
        Me.txtadminuser.Name = "txtadminuser"
        Me.txtadminuser.Size = New System.Drawing.Size(368, 20)
        Me.txtadminuser.TabIndex = 24
        Me.txtadminuser.Text = "CN=Admin,CN=Users and Groups,CN=MyApp,DC=EXAMPLECORP,DC=COM"
        '
        'txtapplicationDN
        '
        Me.txtapplicationDN.Location = New System.Drawing.Point(16, 72)
        Me.txtapplicationDN.Name = "txtapplicationDN"
        Me.txtapplicationDN.Size = New System.Drawing.Size(264, 20)
        Me.txtapplicationDN.TabIndex = 22
        Me.txtapplicationDN.Text = "CN=MyApp,DC=EXAMPLECORP,DC=COM"
        '
        'txtport
        '
        Me.txtport.Location = New System.Drawing.Point(184, 24)
        Me.txtport.Name = "txtport"
        Me.txtport.Size = New System.Drawing.Size(152, 20)
        Me.txtport.TabIndex = 20
        Me.txtport.Text = "1389"
        '
        'txtsrvname
        '
        Me.txtsrvname.Location = New System.Drawing.Point(16, 24)
        Me.txtsrvname.Name = "txtsrvname"
        Me.txtsrvname.Size = New System.Drawing.Size(152, 20)
        Me.txtsrvname.TabIndex = 18
        Me.txtsrvname.Text = "localhost"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 152)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(128, 16)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Admin PWD"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 16)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Admin User name"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 16)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Binding Entry"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(184, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(152, 16)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "port"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(152, 16)
        Me.Label3.TabIndex = 19
        Me.Label3.Text = "host"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(8, 208)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(280, 24)
        Me.Button1.TabIndex = 28
        Me.Button1.Text = "Connect"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Ch_Anonymous)
        Me.GroupBox1.Controls.Add(Me.Ch_Encryption)
        Me.GroupBox1.Controls.Add(Me.Ch_ServerBind)
        Me.GroupBox1.Controls.Add(Me.Ch_Secure)
        Me.GroupBox1.Controls.Add(Me.Ch_None)
        Me.GroupBox1.Location = New System.Drawing.Point(312, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(208, 168)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Authentication Type"
        '
        'Ch_None
        '
        Me.Ch_None.Location = New System.Drawing.Point(8, 24)
        Me.Ch_None.Name = "Ch_None"
        Me.Ch_None.Size = New System.Drawing.Size(120, 16)
        Me.Ch_None.TabIndex = 0
        Me.Ch_None.Tag = "0"
        Me.Ch_None.Text = "None"
        '
        'Ch_Secure
        '
        Me.Ch_Secure.Location = New System.Drawing.Point(8, 48)
        Me.Ch_Secure.Name = "Ch_Secure"
        Me.Ch_Secure.Size = New System.Drawing.Size(120, 16)
        Me.Ch_Secure.TabIndex = 1
        Me.Ch_Secure.Tag = "1"
        Me.Ch_Secure.Text = "Secure"
        '
        'Ch_ServerBind
        '
        Me.Ch_ServerBind.Location = New System.Drawing.Point(8, 72)
        Me.Ch_ServerBind.Name = "Ch_ServerBind"
        Me.Ch_ServerBind.Size = New System.Drawing.Size(120, 16)
        Me.Ch_ServerBind.TabIndex = 2
        Me.Ch_ServerBind.Tag = "512"
        Me.Ch_ServerBind.Text = "ServerBind"
        '
        'Ch_Encryption
        '
        Me.Ch_Encryption.Location = New System.Drawing.Point(8, 96)
        Me.Ch_Encryption.Name = "Ch_Encryption"
        Me.Ch_Encryption.Size = New System.Drawing.Size(152, 16)
        Me.Ch_Encryption.TabIndex = 4
        Me.Ch_Encryption.Tag = "2"
        Me.Ch_Encryption.Text = "Secure Socket Layer / Encryption"
        '
        'Ch_Anonymous
        '
        Me.Ch_Anonymous.Location = New System.Drawing.Point(8, 120)
        Me.Ch_Anonymous.Name = "Ch_Anonymous"
        Me.Ch_Anonymous.Size = New System.Drawing.Size(120, 16)
        Me.Ch_Anonymous.TabIndex = 5
        Me.Ch_Anonymous.Tag = "16"
        Me.Ch_Anonymous.Text = "Anonymous"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(8, 248)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(200, 16)
        Me.CheckBox1.TabIndex = 30
        Me.CheckBox1.Text = "Use UID/PWD pair"
        '
        'testbind
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(584, 341)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtadminpwd)
        Me.Controls.Add(Me.txtadminuser)
        Me.Controls.Add(Me.txtapplicationDN)
        Me.Controls.Add(Me.txtport)
        Me.Controls.Add(Me.txtsrvname)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Name = "testbind"
        Me.Text = "testbind"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
