<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents xtxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents xlblProvider As System.Windows.Forms.Label
    Friend WithEvents xlblPassword As System.Windows.Forms.Label
    Friend WithEvents xbtnAccess As System.Windows.Forms.Button
    Friend WithEvents xbtnConnect As System.Windows.Forms.Button
    Friend WithEvents xlblUser As System.Windows.Forms.Label
    Friend WithEvents xlblDatasource As System.Windows.Forms.Label
    Friend WithEvents xcboDatabase As System.Windows.Forms.ComboBox
    Friend WithEvents xcboUser As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents xcboDatasource As System.Windows.Forms.ComboBox
    Friend WithEvents xbtnCancel As System.Windows.Forms.Button

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.xtxtPassword = New System.Windows.Forms.TextBox
        Me.xlblProvider = New System.Windows.Forms.Label
        Me.xlblPassword = New System.Windows.Forms.Label
        Me.xbtnAccess = New System.Windows.Forms.Button
        Me.xbtnConnect = New System.Windows.Forms.Button
        Me.xlblUser = New System.Windows.Forms.Label
        Me.xlblDatasource = New System.Windows.Forms.Label
        Me.xcboDatabase = New System.Windows.Forms.ComboBox
        Me.xcboUser = New System.Windows.Forms.ComboBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.xcboDatasource = New System.Windows.Forms.ComboBox
        Me.xbtnCancel = New System.Windows.Forms.Button
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'xtxtPassword
        '
        Me.xtxtPassword.Location = New System.Drawing.Point(152, 104)
        Me.xtxtPassword.Name = "xtxtPassword"
        Me.xtxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.xtxtPassword.Size = New System.Drawing.Size(152, 20)
        Me.xtxtPassword.TabIndex = 4
        '
        'xlblProvider
        '
        Me.xlblProvider.AutoSize = True
        Me.xlblProvider.Location = New System.Drawing.Point(16, 128)
        Me.xlblProvider.Name = "xlblProvider"
        Me.xlblProvider.Size = New System.Drawing.Size(100, 16)
        Me.xlblProvider.TabIndex = 29
        Me.xlblProvider.Text = "Adatbázis :"
        '
        'xlblPassword
        '
        Me.xlblPassword.AutoSize = True
        Me.xlblPassword.Location = New System.Drawing.Point(16, 104)
        Me.xlblPassword.Name = "xlblPassword"
        Me.xlblPassword.Size = New System.Drawing.Size(100, 16)
        Me.xlblPassword.TabIndex = 30
        Me.xlblPassword.Text = "Password :"
        '
        'xbtnAccess
        '
        Me.xbtnAccess.Location = New System.Drawing.Point(368, 80)
        Me.xbtnAccess.Name = "xbtnAccess"
        Me.xbtnAccess.Size = New System.Drawing.Size(24, 20)
        Me.xbtnAccess.TabIndex = 2
        Me.xbtnAccess.Text = "..."
        '
        'xbtnConnect
        '
        Me.xbtnConnect.Location = New System.Drawing.Point(64, 152)
        Me.xbtnConnect.Name = "xbtnConnect"
        Me.xbtnConnect.Size = New System.Drawing.Size(104, 24)
        Me.xbtnConnect.TabIndex = 6
        Me.xbtnConnect.Text = "&Csatlakozás"
        '
        'xlblUser
        '
        Me.xlblUser.AutoSize = True
        Me.xlblUser.Location = New System.Drawing.Point(16, 80)
        Me.xlblUser.Name = "xlblUser"
        Me.xlblUser.Size = New System.Drawing.Size(100, 16)
        Me.xlblUser.TabIndex = 32
        Me.xlblUser.Text = "User :"
        '
        'xlblDatasource
        '
        Me.xlblDatasource.AutoSize = True
        Me.xlblDatasource.Location = New System.Drawing.Point(16, 56)
        Me.xlblDatasource.Name = "xlblDatasource"
        Me.xlblDatasource.Size = New System.Drawing.Size(100, 16)
        Me.xlblDatasource.TabIndex = 33
        Me.xlblDatasource.Text = "Datasource :"
        '
        'xcboDatabase
        '
        Me.xcboDatabase.Location = New System.Drawing.Point(152, 128)
        Me.xcboDatabase.Name = "xcboDatabase"
        Me.xcboDatabase.Size = New System.Drawing.Size(152, 21)
        Me.xcboDatabase.TabIndex = 5
        '
        'xcboUser
        '
        Me.xcboUser.Location = New System.Drawing.Point(152, 80)
        Me.xcboUser.Name = "xcboUser"
        Me.xcboUser.Size = New System.Drawing.Size(152, 21)
        Me.xcboUser.TabIndex = 3
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.Login.My.Resources.LoginShatterGr
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(400, 48)
        Me.PictureBox1.TabIndex = 35
        Me.PictureBox1.TabStop = False
        '
        'xcboDatasource
        '
        Me.xcboDatasource.Location = New System.Drawing.Point(152, 56)
        Me.xcboDatasource.Name = "xcboDatasource"
        Me.xcboDatasource.Size = New System.Drawing.Size(152, 21)
        Me.xcboDatasource.TabIndex = 1
        '
        'xbtnCancel
        '
        Me.xbtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.xbtnCancel.Location = New System.Drawing.Point(32, 152)
        Me.xbtnCancel.Name = "xbtnCancel"
        Me.xbtnCancel.TabIndex = 7
        Me.xbtnCancel.Text = "Mégsem"
        Me.xbtnCancel.Visible = False
        '
        'LoginForm
        '
        Me.ClientSize = New System.Drawing.Size(400, 184)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.xlblUser)
        Me.Controls.Add(Me.xlblDatasource)
        Me.Controls.Add(Me.xtxtPassword)
        Me.Controls.Add(Me.xlblProvider)
        Me.Controls.Add(Me.xlblPassword)
        Me.Controls.Add(Me.xbtnAccess)
        Me.Controls.Add(Me.xbtnConnect)
        Me.Controls.Add(Me.xcboDatabase)
        Me.Controls.Add(Me.xcboUser)
        Me.Controls.Add(Me.xcboDatasource)
        Me.Controls.Add(Me.xbtnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "LoginForm"
        Me.Text = "LoginForm"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
