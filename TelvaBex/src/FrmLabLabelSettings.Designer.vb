<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabLabelSettings
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents PrintGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PrinterEditor As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ReceptionEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents HintLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabLabelSettings))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.PrintGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PrinterEditor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ReceptionEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.HintLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Dim Editors As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim PrinterLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.PrintGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrintGroup.SuspendLayout()
        CType(Me.PrinterEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReceptionEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "إعدادات ملصقات العينات")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "طابعة الملصقات، وطباعتها من الاستقبال مع إيصال المريض؛ الفني يطبعها من المختبر دائمًا.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        Me.Body.Controls.Add(Me.PrintGroup)
        '
        'PrintGroup
        '
        SilaLabChrome.ConfigureGroup(Me.PrintGroup, "PrintGroup", "الطباعة")
        Me.PrintGroup.Controls.Add(Editors)
        Me.PrintGroup.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Editors
        '
        Editors.Name = "Editors"
        Editors.Dock = DockStyle.Fill
        Editors.Padding = New Padding(8, 8, 8, 4)
        Editors.ColumnCount = 2
        Editors.RowCount = 3
        Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 120.0!))
        Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 32.0!))
        Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Editors.Controls.Add(PrinterLabel, 0, 0)
        Editors.Controls.Add(Me.PrinterEditor, 1, 0)
        Editors.Controls.Add(Me.ReceptionEditor, 1, 1)
        '
        'PrinterLabel
        '
        SilaLabChrome.ConfigureLabel(PrinterLabel, "PrinterLabel", "طابعة الملصقات:")
        '
        'PrinterEditor
        '
        SilaLabChrome.ConfigureCombo(Me.PrinterEditor, "PrinterEditor", "بلا طابعة = معاينة الملصقات قبل الطباعة")
        Me.PrinterEditor.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.PrinterEditor.Properties.NullValuePromptShowForEmptyValue = True
        Me.PrinterEditor.Properties.MaxLength = 100
        '
        'ReceptionEditor
        '
        Me.ReceptionEditor.Name = "ReceptionEditor"
        Me.ReceptionEditor.Text = "طباعة ملصقات العينات من الاستقبال عند طباعة إيصال المريض"
        Me.ReceptionEditor.Dock = DockStyle.Fill
        '
        'HintLabel
        '
        SilaLabChrome.ConfigureStatus(Me.HintLabel, "HintLabel", "")
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", DockStyle.Bottom)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave})
        '
        'BtnSave
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ إعدادات الملصقات للشركة", "SaveSvg", resources, 100)
        '
        'FrmLabLabelSettings
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabLabelSettings", "المختبر | إعدادات الملصقات", New System.Drawing.Size(660, 300), System.Drawing.Size.Empty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.HintLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.PrinterEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReceptionEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrintGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PrintGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
