<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLabReportGroups
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NameEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents OrderEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents NoteEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ActiveEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabReportGroups))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.NameEditor = New DevExpress.XtraEditors.TextEdit()
        Me.OrderEditor = New DevExpress.XtraEditors.SpinEdit()
        Me.NoteEditor = New DevExpress.XtraEditors.TextEdit()
        Me.ActiveEditor = New DevExpress.XtraEditors.CheckEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Dim editorsPanel As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Dim nameLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim orderLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        Dim noteLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.EditorsGroup.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "مجموعات تقارير المختبر")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "تصنيف داخلي لتحاليل المختبر. لا يُطبع في ورقة النتيجة؛ ترتيب الطباعة برقم ترتيب القالب.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        '
        'Grid
        '
        '
        'View
        '
        SilaLabChrome.ConfigureGrid(Me.Grid, Me.View, "Grid", "View", True)
        SilaLabChrome.ConfigureFind(Me.View, "ابحث باسم المجموعة أو ترتيبها...", "GroupName;DisplayOrder")
        SilaLabChrome.AddColumn(Me.View, "IDNumber", "الرقم", 70, -1, False)
        SilaLabChrome.AddColumn(Me.View, "GroupName", "المجموعة", 400, 200, True)
        SilaLabChrome.AddColumn(Me.View, "DisplayOrder", "الترتيب", 100, 80, True)
        SilaLabChrome.AddColumn(Me.View, "IsActive", "نشطة", 100, 80, True)
        '
        'EditorsGroup
        '
        SilaLabChrome.ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات المجموعة")
        Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EditorsGroup.Height = 140
        '
        'editorsPanel
        '
        editorsPanel.Name = "Editors"
        editorsPanel.Dock = System.Windows.Forms.DockStyle.Fill
        editorsPanel.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        editorsPanel.ColumnCount = 4
        editorsPanel.RowCount = 4
        editorsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        editorsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        editorsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        editorsPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 140.0!))
        editorsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        editorsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        editorsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        editorsPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'NameLabel / OrderLabel / NoteLabel
        '
        SilaLabChrome.ConfigureLabel(nameLabel, "NameLabel", "المجموعة:")
        SilaLabChrome.ConfigureLabel(orderLabel, "OrderLabel", "الترتيب:")
        SilaLabChrome.ConfigureLabel(noteLabel, "NoteLabel", "ملاحظة:")
        '
        'NoteEditor
        '
        SilaLabChrome.ConfigureEditor(Me.NoteEditor, "NoteEditor", "ملاحظة للمختبر (اختيارية)، لا تُطبع في ورقة النتيجة")
        Me.NoteEditor.Properties.MaxLength = 300
        Me.NoteEditor.ToolTip = "ملاحظة للمختبر فقط. لا تُطبع في ورقة النتيجة"
        '
        'NameEditor
        '
        SilaLabChrome.ConfigureEditor(Me.NameEditor, "NameEditor", "مثل Hematology")
        Me.NameEditor.Properties.MaxLength = 150
        '
        'OrderEditor
        '
        SilaLabChrome.ConfigureEditor(Me.OrderEditor, "OrderEditor", "")
        Me.OrderEditor.Properties.IsFloatValue = False
        Me.OrderEditor.Properties.MinValue = 0D
        Me.OrderEditor.Properties.MaxValue = 100000D
        '
        'ActiveEditor
        '
        Me.ActiveEditor.Name = "ActiveEditor"
        Me.ActiveEditor.Text = "نشطة"
        Me.ActiveEditor.Checked = True
        Me.ActiveEditor.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'Editors panel layout
        '
        editorsPanel.Controls.Add(nameLabel, 0, 0)
        editorsPanel.Controls.Add(Me.NameEditor, 1, 0)
        editorsPanel.Controls.Add(orderLabel, 2, 0)
        editorsPanel.Controls.Add(Me.OrderEditor, 3, 0)
        editorsPanel.Controls.Add(noteLabel, 0, 1)
        editorsPanel.Controls.Add(Me.NoteEditor, 1, 1)
        editorsPanel.SetColumnSpan(Me.NoteEditor, 3)
        editorsPanel.Controls.Add(Me.ActiveEditor, 1, 2)
        Me.EditorsGroup.Controls.Add(editorsPanel)
        '
        'Body
        '
        Me.Body.Controls.Add(Me.Grid)
        Me.Body.Controls.Add(Me.EditorsGroup)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnSave
        '
        SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ المجموعة المختارة أو الجديدة", "SaveSvg", resources, 100)
        '
        'BtnNew
        '
        SilaLabChrome.ConfigureCommand(Me.BtnNew, "BtnNew", "مجموعة جديدة", "إدخال مجموعة تقرير جديدة", "NewSvg", resources, 130)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnNew})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "اختر مجموعة لتعديلها أو انقر «مجموعة جديدة». لا تُحذف مجموعة؛ تُعطَّل بإلغاء «نشطة».")
        '
        'FrmLabReportGroups
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabReportGroups", "المختبر | مجموعات التقارير", New System.Drawing.Size(760, 520), New System.Drawing.Size(660, 440))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditorsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.EditorsGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
