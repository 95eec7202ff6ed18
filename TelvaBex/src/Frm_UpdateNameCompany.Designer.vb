<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Frm_UpdateNameCompany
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Frm_UpdateNameCompany))
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.txt_database = New System.Windows.Forms.TextBox()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.COMPANY = New DevExpress.XtraEditors.TextEdit()
        Me.databasename = New DevExpress.XtraEditors.TextEdit()
        CType(Me.COMPANY.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.databasename.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnSave
        '
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(212, 48)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(125, 37)
        Me.BtnSave.TabIndex = 4
        Me.BtnSave.Text = "حفظ التعديلات"
        '
        'txt_database
        '
        Me.txt_database.CausesValidation = False
        Me.txt_database.Location = New System.Drawing.Point(453, 13)
        Me.txt_database.Name = "txt_database"
        Me.txt_database.ReadOnly = True
        Me.txt_database.Size = New System.Drawing.Size(12, 22)
        Me.txt_database.TabIndex = 1
        Me.txt_database.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txt_database.Visible = False
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(471, 18)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(59, 13)
        Me.LabelControl2.TabIndex = 0
        Me.LabelControl2.Text = "اسم النشاط :"
        '
        'COMPANY
        '
        Me.COMPANY.EnterMoveNextControl = True
        Me.COMPANY.Location = New System.Drawing.Point(141, 13)
        Me.COMPANY.Name = "COMPANY"
        Me.COMPANY.Properties.Appearance.Options.UseTextOptions = True
        Me.COMPANY.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.COMPANY.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.COMPANY.Size = New System.Drawing.Size(323, 22)
        Me.COMPANY.TabIndex = 2
        '
        'databasename
        '
        Me.databasename.EnterMoveNextControl = True
        Me.databasename.Location = New System.Drawing.Point(6, 13)
        Me.databasename.Name = "databasename"
        Me.databasename.Properties.Appearance.Options.UseTextOptions = True
        Me.databasename.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.databasename.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.databasename.Size = New System.Drawing.Size(133, 22)
        Me.databasename.TabIndex = 3
        '
        'Frm_UpdateNameCompany
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(539, 97)
        Me.Controls.Add(Me.databasename)
        Me.Controls.Add(Me.BtnSave)
        Me.Controls.Add(Me.txt_database)
        Me.Controls.Add(Me.LabelControl2)
        Me.Controls.Add(Me.COMPANY)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "Frm_UpdateNameCompany"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "تغيير بيانات النشــــــــــاط"
        CType(Me.COMPANY.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.databasename.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txt_database As System.Windows.Forms.TextBox
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents COMPANY As DevExpress.XtraEditors.TextEdit
    Friend WithEvents databasename As DevExpress.XtraEditors.TextEdit
End Class
