<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPayrollQuickComponent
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPayrollQuickComponent))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.AccountTreeID = New DevExpress.XtraEditors.TextEdit()
        Me.ComponentNote = New DevExpress.XtraEditors.MemoEdit()
        Me.LblNote = New DevExpress.XtraEditors.LabelControl()
        Me.AccountName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblAccount = New DevExpress.XtraEditors.LabelControl()
        Me.PostMode = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblPostMode = New DevExpress.XtraEditors.LabelControl()
        Me.Amount = New DevExpress.XtraEditors.TextEdit()
        Me.LblAmount = New DevExpress.XtraEditors.LabelControl()
        Me.ComponentName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LblComponentName = New DevExpress.XtraEditors.LabelControl()
        Me.EmployeeName = New DevExpress.XtraEditors.TextEdit()
        Me.LblEmployeeName = New DevExpress.XtraEditors.LabelControl()
        Me.PanelControlBottom = New DevExpress.XtraEditors.PanelControl()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.AccountTreeID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComponentNote.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AccountName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PostMode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Amount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComponentName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmployeeName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControlBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControlBottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.AccountTreeID)
        Me.GroupControl1.Controls.Add(Me.ComponentNote)
        Me.GroupControl1.Controls.Add(Me.LblNote)
        Me.GroupControl1.Controls.Add(Me.AccountName)
        Me.GroupControl1.Controls.Add(Me.LblAccount)
        Me.GroupControl1.Controls.Add(Me.PostMode)
        Me.GroupControl1.Controls.Add(Me.LblPostMode)
        Me.GroupControl1.Controls.Add(Me.Amount)
        Me.GroupControl1.Controls.Add(Me.LblAmount)
        Me.GroupControl1.Controls.Add(Me.ComponentName)
        Me.GroupControl1.Controls.Add(Me.LblComponentName)
        Me.GroupControl1.Controls.Add(Me.EmployeeName)
        Me.GroupControl1.Controls.Add(Me.LblEmployeeName)
        Me.GroupControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl1.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(494, 231)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "بيانات البند"
        '
        'AccountTreeID
        '
        Me.AccountTreeID.Enabled = False
        Me.AccountTreeID.Location = New System.Drawing.Point(383, 89)
        Me.AccountTreeID.Name = "AccountTreeID"
        Me.AccountTreeID.Size = New System.Drawing.Size(47, 22)
        Me.AccountTreeID.TabIndex = 12
        Me.AccountTreeID.Visible = False
        '
        'ComponentNote
        '
        Me.ComponentNote.Location = New System.Drawing.Point(16, 117)
        Me.ComponentNote.Name = "ComponentNote"
        Me.ComponentNote.Size = New System.Drawing.Size(414, 102)
        Me.ComponentNote.TabIndex = 11
        '
        'LblNote
        '
        Me.LblNote.Appearance.Options.UseTextOptions = True
        Me.LblNote.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblNote.Location = New System.Drawing.Point(436, 120)
        Me.LblNote.Name = "LblNote"
        Me.LblNote.Size = New System.Drawing.Size(40, 13)
        Me.LblNote.TabIndex = 10
        Me.LblNote.Text = "ملاحظة :"
        '
        'AccountName
        '
        Me.AccountName.Location = New System.Drawing.Point(16, 89)
        Me.AccountName.Name = "AccountName"
        Me.AccountName.Properties.Appearance.Options.UseTextOptions = True
        Me.AccountName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.AccountName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.AccountName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AccountName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.AccountName.Size = New System.Drawing.Size(414, 22)
        Me.AccountName.TabIndex = 9
        '
        'LblAccount
        '
        Me.LblAccount.Appearance.Options.UseTextOptions = True
        Me.LblAccount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblAccount.Location = New System.Drawing.Point(436, 92)
        Me.LblAccount.Name = "LblAccount"
        Me.LblAccount.Size = New System.Drawing.Size(41, 13)
        Me.LblAccount.TabIndex = 8
        Me.LblAccount.Text = "الحساب :"
        '
        'PostMode
        '
        Me.PostMode.Location = New System.Drawing.Point(16, 61)
        Me.PostMode.Name = "PostMode"
        Me.PostMode.Properties.Appearance.Options.UseTextOptions = True
        Me.PostMode.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PostMode.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PostMode.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.PostMode.Properties.Items.AddRange(New Object() {"ضمن الصافي", "حساب مستقل"})
        Me.PostMode.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PostMode.Size = New System.Drawing.Size(154, 22)
        Me.PostMode.TabIndex = 7
        '
        'LblPostMode
        '
        Me.LblPostMode.Appearance.Options.UseTextOptions = True
        Me.LblPostMode.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblPostMode.Location = New System.Drawing.Point(176, 64)
        Me.LblPostMode.Name = "LblPostMode"
        Me.LblPostMode.Size = New System.Drawing.Size(29, 13)
        Me.LblPostMode.TabIndex = 6
        Me.LblPostMode.Text = "القيد :"
        '
        'Amount
        '
        Me.Amount.Location = New System.Drawing.Point(245, 61)
        Me.Amount.Name = "Amount"
        Me.Amount.Properties.Appearance.Options.UseTextOptions = True
        Me.Amount.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.Amount.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.Amount.Size = New System.Drawing.Size(185, 22)
        Me.Amount.TabIndex = 5
        '
        'LblAmount
        '
        Me.LblAmount.Appearance.Options.UseTextOptions = True
        Me.LblAmount.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblAmount.Location = New System.Drawing.Point(436, 64)
        Me.LblAmount.Name = "LblAmount"
        Me.LblAmount.Size = New System.Drawing.Size(35, 13)
        Me.LblAmount.TabIndex = 4
        Me.LblAmount.Text = "القيمة :"
        '
        'ComponentName
        '
        Me.ComponentName.Location = New System.Drawing.Point(16, 33)
        Me.ComponentName.Name = "ComponentName"
        Me.ComponentName.Properties.Appearance.Options.UseTextOptions = True
        Me.ComponentName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ComponentName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ComponentName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ComponentName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.ComponentName.Size = New System.Drawing.Size(154, 22)
        Me.ComponentName.TabIndex = 3
        '
        'LblComponentName
        '
        Me.LblComponentName.Appearance.Options.UseTextOptions = True
        Me.LblComponentName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblComponentName.Location = New System.Drawing.Point(176, 36)
        Me.LblComponentName.Name = "LblComponentName"
        Me.LblComponentName.Size = New System.Drawing.Size(27, 13)
        Me.LblComponentName.TabIndex = 2
        Me.LblComponentName.Text = "البند :"
        '
        'EmployeeName
        '
        Me.EmployeeName.Location = New System.Drawing.Point(245, 33)
        Me.EmployeeName.Name = "EmployeeName"
        Me.EmployeeName.Properties.Appearance.Options.UseTextOptions = True
        Me.EmployeeName.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.EmployeeName.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.EmployeeName.Properties.ReadOnly = True
        Me.EmployeeName.Size = New System.Drawing.Size(185, 22)
        Me.EmployeeName.TabIndex = 1
        '
        'LblEmployeeName
        '
        Me.LblEmployeeName.Appearance.Options.UseTextOptions = True
        Me.LblEmployeeName.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblEmployeeName.Location = New System.Drawing.Point(436, 36)
        Me.LblEmployeeName.Name = "LblEmployeeName"
        Me.LblEmployeeName.Size = New System.Drawing.Size(45, 13)
        Me.LblEmployeeName.TabIndex = 0
        Me.LblEmployeeName.Text = "الموظف :"
        '
        'PanelControlBottom
        '
        Me.PanelControlBottom.Controls.Add(Me.BtnSave)
        Me.PanelControlBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControlBottom.Location = New System.Drawing.Point(0, 231)
        Me.PanelControlBottom.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControlBottom.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControlBottom.Name = "PanelControlBottom"
        Me.PanelControlBottom.Size = New System.Drawing.Size(494, 45)
        Me.PanelControlBottom.TabIndex = 1
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(441, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 0
        Me.BtnSave.TabStop = False
        Me.BtnSave.Text = "موافق"
        Me.BtnSave.ToolTip = "موافق"
        '
        'FrmPayrollQuickComponent
        '
        Me.AcceptButton = Me.BtnSave
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(494, 276)
        Me.Controls.Add(Me.GroupControl1)
        Me.Controls.Add(Me.PanelControlBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPayrollQuickComponent"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "بند سريع"
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.AccountTreeID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComponentNote.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AccountName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PostMode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Amount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComponentName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmployeeName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PanelControlBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelControlBottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EmployeeName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblEmployeeName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComponentName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblComponentName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Amount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PostMode As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblPostMode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccountName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblAccount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ComponentNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AccountTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelControlBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
End Class
