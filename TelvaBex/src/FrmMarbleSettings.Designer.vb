<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmMarbleSettings
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ExpenseAccountLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ExpenseAccountName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ExpenseAccountID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents JournalBookLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents JournalBookName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents JournalBookID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WasteAccountLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WasteAccountName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WasteAccountID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WasteHintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CommandPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMarbleSettings))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.ExpenseAccountLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ExpenseAccountName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ExpenseAccountID = New DevExpress.XtraEditors.TextEdit()
        Me.JournalBookLabel = New DevExpress.XtraEditors.LabelControl()
        Me.JournalBookName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.JournalBookID = New DevExpress.XtraEditors.TextEdit()
        Me.WasteAccountLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WasteAccountName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WasteAccountID = New DevExpress.XtraEditors.TextEdit()
        Me.WasteHintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.CommandPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnClose = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CommandPanel.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Text = "إعدادات الرخام"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Text = "حساب مصروف أجور الفنيين ودفتر القيود الذي يُثبت فيه استحقاقهم عند اعتماد الفاتورة."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "حسابات مصنعيات الرخام")
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.EditorsGroup.Height = 106
        '
        'Editors
        '
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 2
        Me.Editors.RowCount = 5
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 160.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 0.0!))
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'ExpenseAccountLabel
        '
        ConfigureLabel(Me.ExpenseAccountLabel, "ExpenseAccountLabel", "حساب مصروف المصنعيات :")
        '
        'ExpenseAccountName
        '
        ConfigurePicker(Me.ExpenseAccountName, "ExpenseAccountName", "حساب المصروف الذي تُجمَّع فيه مصنعيات الفنيين عند اعتماد الفاتورة")
        '
        'ExpenseAccountID
        '
        ConfigureHiddenId(Me.ExpenseAccountID, "ExpenseAccountID")
        '
        'JournalBookLabel
        '
        ConfigureLabel(Me.JournalBookLabel, "JournalBookLabel", "دفتر القيود :")
        '
        'JournalBookName
        '
        ConfigurePicker(Me.JournalBookName, "JournalBookName", "دفتر القيود المالية الذي يُثبت فيه استحقاق الفنيين")
        '
        'JournalBookID
        '
        ConfigureHiddenId(Me.JournalBookID, "JournalBookID")
        '
        'WasteAccountLabel
        '
        ConfigureLabel(Me.WasteAccountLabel, "WasteAccountLabel", "حساب مصروفات الهدر :")
        '
        'WasteAccountName
        '
        ConfigurePicker(Me.WasteAccountName, "WasteAccountName", "حساب المصروف الذي يُقيَّد عليه هدر الرخام عند اعتماد الفاتورة")
        '
        'WasteAccountID
        '
        ConfigureHiddenId(Me.WasteAccountID, "WasteAccountID")
        '
        'WasteHintLabel
        '
        ConfigureLabel(Me.WasteHintLabel, "WasteHintLabel", "إن تُرك فارغًا يُقيَّد الهدر على حساب تكلفة المبيعات.")
        Me.WasteHintLabel.Appearance.Options.UseForeColor = True
        Me.WasteHintLabel.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText
        Me.WasteHintLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.WasteAccountLabel.Visible = False
        Me.WasteAccountName.Visible = False
        Me.WasteHintLabel.Visible = False
        '
        'Editors
        '
        Me.Editors.Controls.Add(Me.ExpenseAccountLabel, 0, 0)
        Me.Editors.Controls.Add(Me.ExpenseAccountName, 1, 0)
        Me.Editors.Controls.Add(Me.JournalBookLabel, 0, 1)
        Me.Editors.Controls.Add(Me.JournalBookName, 1, 1)
        Me.Editors.Controls.Add(Me.WasteAccountLabel, 0, 2)
        Me.Editors.Controls.Add(Me.WasteAccountName, 1, 2)
        Me.Editors.Controls.Add(Me.WasteHintLabel, 1, 3)
        '
        'EditorsGroup
        '
        Me.EditorsGroup.Controls.Add(Me.Editors)
        Me.EditorsGroup.Controls.Add(Me.ExpenseAccountID)
        Me.EditorsGroup.Controls.Add(Me.JournalBookID)
        Me.EditorsGroup.Controls.Add(Me.WasteAccountID)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'CommandPanel
        '
        Me.CommandPanel.Name = "CommandPanel"
        Me.CommandPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CommandPanel.MinimumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.MaximumSize = New System.Drawing.Size(0, 45)
        Me.CommandPanel.Size = New System.Drawing.Size(560, 45)
        '
        'BtnClose
        '
        ConfigureIconCommand(Me.BtnClose, "BtnClose", "إغلاق (Esc)", resources)
        '
        'BtnSave
        '
        ConfigureIconCommand(Me.BtnSave, "BtnSave", "تخزين (F10)", resources)
        Me.BtnSave.TabStop = True
        '
        'CommandPanel
        '
        Me.CommandPanel.Controls.Add(Me.BtnClose)
        Me.CommandPanel.Controls.Add(Me.BtnSave)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = "اختر الحسابين ثم «تخزين». لا تُعتمد فاتورة رخام قبل تحديدهما."
        '
        'FrmMarbleSettings
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 252)
        Me.MinimumSize = New System.Drawing.Size(480, 290)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.CommandPanel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmMarbleSettings"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الرخام | إعدادات الرخام"
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Editors.ResumeLayout(False)
        CType(Me.CommandPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CommandPanel.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigurePicker(ByVal editor As DevExpress.XtraEditors.ComboBoxEdit, ByVal name As String, ByVal hint As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.Properties.AutoHeight = False
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        editor.ToolTip = hint
    End Sub

    Private Shared Sub ConfigureHiddenId(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String)
        editor.Name = name
        editor.Visible = False
        editor.TabStop = False
        editor.Properties.ReadOnly = True
    End Sub

    Private Shared Sub ConfigureIconCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal hint As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name
        button.AccessibleName = hint
        button.ToolTip = hint
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        button.ImageOptions.SvgImage = CType(resources.GetObject(name & ".ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        button.TabStop = False
    End Sub

End Class
