<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLabExternalSettings
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents SettingsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BillingEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents JournalEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PriceEditor As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents HintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabExternalSettings))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.SettingsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.BillingEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.JournalEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.PriceEditor = New DevExpress.XtraEditors.ImageComboBoxEdit()
        Me.HintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Dim editors As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim priceCaption As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.SettingsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SettingsGroup.SuspendLayout()
        CType(Me.PriceEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BillingEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.JournalEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Call SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "إعدادات Lab to Lab")
        '
        'DescriptionLabel
        '
        Call SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "تفوتر حالات Lab to Lab وقيمتها المالية؛ لا فاتورة خدمة ولا سعر في هذا الإصدار.")
        '
        'Body
        '
        Call SilaLabChrome.ConfigureBody(Me.Body, "Body")
        '
        'SettingsGroup
        '
        Call SilaLabChrome.ConfigureGroup(Me.SettingsGroup, "SettingsGroup", "المالية")
        Me.SettingsGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Editors
        '
        editors.Name = "Editors"
        editors.Dock = System.Windows.Forms.DockStyle.Fill
        editors.Padding = New System.Windows.Forms.Padding(8, 8, 8, 4)
        editors.ColumnCount = 2
        editors.RowCount = 4
        editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'BillingEditor
        '
        Me.BillingEditor.Name = "BillingEditor"
        Me.BillingEditor.Text = "تفوتر حالات Lab to Lab (يُحفظ اختيارك ولا تُنشأ فاتورة خدمة في هذا الإصدار)"
        Me.BillingEditor.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'JournalEditor
        '
        Me.JournalEditor.Name = "JournalEditor"
        Me.JournalEditor.Text = "ترحيل قيد مالي عند تسجيل كل حالة Lab to Lab (معطّل افتراضيًا)"
        Me.JournalEditor.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'PriceLabel
        '
        Call SilaLabChrome.ConfigureLabel(priceCaption, "PriceLabel", "مصدر السعر:")
        '
        'PriceEditor
        '
        Call SilaLabChrome.ConfigureEditor(Me.PriceEditor, "PriceEditor", "")
        Me.PriceEditor.Properties.Buttons.Clear()
        Me.PriceEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.PriceEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.PriceEditor.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("بدون سعر", 0), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("السعر الأول", 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("السعر الثاني", 2)})
        Me.PriceEditor.SelectedIndex = 0
        Me.PriceEditor.ToolTip = "سعر التحليل الذي يدخل إجمالي القيد المالي عند تفعيله؛ «بدون سعر» = لا قيد"
        '
        'layout
        '
        editors.Controls.Add(Me.BillingEditor, 0, 0)
        editors.SetColumnSpan(Me.BillingEditor, 2)
        editors.Controls.Add(Me.JournalEditor, 0, 1)
        editors.SetColumnSpan(Me.JournalEditor, 2)
        editors.Controls.Add(priceCaption, 0, 2)
        editors.Controls.Add(Me.PriceEditor, 1, 2)

        Me.SettingsGroup.Controls.Add(editors)
        Me.Body.Controls.Add(Me.SettingsGroup)
        '
        'Commands
        '
        Call SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnSave
        '
        Call SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ إعدادات Lab to Lab للشركة", "SaveSvg", resources, 100)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave})
        '
        'HintLabel
        '
        Call SilaLabChrome.ConfigureStatus(Me.HintLabel, "HintLabel", "")
        '
        'FrmLabExternalSettings
        '
        Call SilaLabChrome.ApplyFormIdentity(Me, "FrmLabExternalSettings", "المختبر | إعدادات Lab to Lab", New System.Drawing.Size(700, 330), System.Drawing.Size.Empty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.PriceEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BillingEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.JournalEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SettingsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SettingsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
