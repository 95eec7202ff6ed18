<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmConnectServer
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelServerName = New DevExpress.XtraEditors.LabelControl()
        Me.ServerName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelLoginName = New DevExpress.XtraEditors.LabelControl()
        Me.LoginName = New DevExpress.XtraEditors.TextEdit()
        Me.LabelLoginPassword = New DevExpress.XtraEditors.LabelControl()
        Me.LoginPassword = New DevExpress.XtraEditors.TextEdit()
        Me.LabelCompanyDb = New DevExpress.XtraEditors.LabelControl()
        Me.CompanyDb = New DevExpress.XtraEditors.TextEdit()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnTest = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        '
        'LabelServerName
        '
        Me.LabelServerName.Location = New System.Drawing.Point(250, 18)
        Me.LabelServerName.Text = "اسـم الـخـادم"
        Me.LabelServerName.Name = "LabelServerName"
        '
        'ServerName
        '
        Me.ServerName.Location = New System.Drawing.Point(12, 15)
        Me.ServerName.Size = New System.Drawing.Size(230, 22)
        Me.ServerName.TabIndex = 0
        Me.ServerName.Name = "ServerName"
        '
        'LabelLoginName
        '
        Me.LabelLoginName.Location = New System.Drawing.Point(250, 50)
        Me.LabelLoginName.Text = "اسـم الـدخـول"
        Me.LabelLoginName.Name = "LabelLoginName"
        '
        'LoginName
        '
        Me.LoginName.Location = New System.Drawing.Point(12, 47)
        Me.LoginName.Size = New System.Drawing.Size(230, 22)
        Me.LoginName.TabIndex = 1
        Me.LoginName.Name = "LoginName"
        '
        'LabelLoginPassword
        '
        Me.LabelLoginPassword.Location = New System.Drawing.Point(250, 82)
        Me.LabelLoginPassword.Text = "كـلـمـة الـمـرور"
        Me.LabelLoginPassword.Name = "LabelLoginPassword"
        '
        'LoginPassword
        '
        Me.LoginPassword.Location = New System.Drawing.Point(12, 79)
        Me.LoginPassword.Size = New System.Drawing.Size(230, 22)
        Me.LoginPassword.TabIndex = 2
        Me.LoginPassword.Properties.PasswordChar = "*"c
        Me.LoginPassword.Name = "LoginPassword"
        '
        'LabelCompanyDb
        '
        Me.LabelCompanyDb.Location = New System.Drawing.Point(250, 114)
        Me.LabelCompanyDb.Text = "قـاعـدة دلـيـل الـشـركـات"
        Me.LabelCompanyDb.Name = "LabelCompanyDb"
        '
        'CompanyDb
        '
        Me.CompanyDb.Location = New System.Drawing.Point(12, 111)
        Me.CompanyDb.Size = New System.Drawing.Size(230, 22)
        Me.CompanyDb.TabIndex = 3
        Me.CompanyDb.Name = "CompanyDb"
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(260, 150)
        Me.BtnSave.Size = New System.Drawing.Size(110, 30)
        Me.BtnSave.Text = "حـفـظ"
        Me.BtnSave.TabIndex = 4
        Me.BtnSave.Name = "BtnSave"
        '
        'BtnTest
        '
        Me.BtnTest.Location = New System.Drawing.Point(136, 150)
        Me.BtnTest.Size = New System.Drawing.Size(110, 30)
        Me.BtnTest.Text = "اخـتـبـار الاتـصـال"
        Me.BtnTest.TabIndex = 5
        Me.BtnTest.Name = "BtnTest"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(12, 150)
        Me.BtnCancel.Size = New System.Drawing.Size(110, 30)
        Me.BtnCancel.Text = "إلـغـاء"
        Me.BtnCancel.TabIndex = 6
        Me.BtnCancel.Name = "BtnCancel"
        '
        'FrmConnectServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 192)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnTest)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.CompanyDb)
        Me.Controls.Add(Me.LabelCompanyDb)
        Me.Controls.Add(Me.LoginPassword)
        Me.Controls.Add(Me.LabelLoginPassword)
        Me.Controls.Add(Me.LoginName)
        Me.Controls.Add(Me.LabelLoginName)
        Me.Controls.Add(Me.ServerName)
        Me.Controls.Add(Me.LabelServerName)
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmConnectServer"
        Me.Text = "الاتـصـال بـالـخـادم"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LabelServerName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ServerName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelLoginName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LoginName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelLoginPassword As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LoginPassword As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelCompanyDb As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CompanyDb As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTest As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
End Class
