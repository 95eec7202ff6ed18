<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLabTubeTypes
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NameEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KindEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ColorEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents OrderEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents ActiveEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl

    Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabTubeTypes))
    Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
    Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
    Me.Body = New System.Windows.Forms.Panel()
    Me.Grid = New DevExpress.XtraGrid.GridControl()
    Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
    Me.EditorsGroup = New DevExpress.XtraEditors.GroupControl()
    Me.NameEditor = New DevExpress.XtraEditors.TextEdit()
    Me.KindEditor = New DevExpress.XtraEditors.TextEdit()
    Me.ColorEditor = New DevExpress.XtraEditors.TextEdit()
    Me.OrderEditor = New DevExpress.XtraEditors.SpinEdit()
    Me.ActiveEditor = New DevExpress.XtraEditors.CheckEdit()
    Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
    Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
    Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
    Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
    Dim editorsLayout As System.Windows.Forms.TableLayoutPanel = New System.Windows.Forms.TableLayoutPanel()
    Dim nameLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
    Dim kindLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
    Dim colorLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
    Dim orderLabel As DevExpress.XtraEditors.LabelControl = New DevExpress.XtraEditors.LabelControl()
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
    SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "أنواع أنابيب المختبر")
    '
    'DescriptionLabel
    '
    SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "لكل قالب نوع أنبوب؛ اسم النوع ولونه يظهران على ملصق العينة، وتُجمَّع تحاليل النوع نفسه في أنبوب واحد.")
    '
    'Body
    '
    SilaLabChrome.ConfigureBody(Me.Body, "Body")
    '
    'Grid
    '
    SilaLabChrome.ConfigureGrid(Me.Grid, Me.View, "Grid", "View", True)
    '
    'View
    '
    SilaLabChrome.ConfigureFind(Me.View, "ابحث باسم الأنبوب أو نوعه أو لونه...", "TubeName;TubeKind;ColorName")
    SilaLabChrome.AddColumn(Me.View, "IDNumber", "الرقم", 70, -1, False)
    SilaLabChrome.AddColumn(Me.View, "TubeName", "الأنبوب", 220, 160, True)
    SilaLabChrome.AddColumn(Me.View, "TubeKind", "النوع", 160, 100, True)
    SilaLabChrome.AddColumn(Me.View, "ColorName", "اللون", 120, 80, True)
    SilaLabChrome.AddColumn(Me.View, "DisplayOrder", "الترتيب", 90, 70, True)
    SilaLabChrome.AddColumn(Me.View, "IsActive", "نشط", 80, 70, True)
    '
    'EditorsGroup
    '
    SilaLabChrome.ConfigureGroup(Me.EditorsGroup, "EditorsGroup", "بيانات الأنبوب")
    Me.EditorsGroup.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.EditorsGroup.Height = 140
    '
    'editorsLayout
    '
    editorsLayout.Name = "Editors"
    editorsLayout.Dock = System.Windows.Forms.DockStyle.Fill
    editorsLayout.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
    editorsLayout.ColumnCount = 4
    editorsLayout.RowCount = 4
    editorsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
    editorsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    editorsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
    editorsLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 200.0!))
    editorsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
    editorsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
    editorsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
    editorsLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    '
    'nameLabel
    '
    SilaLabChrome.ConfigureLabel(nameLabel, "NameLabel", "الأنبوب:")
    '
    'kindLabel
    '
    SilaLabChrome.ConfigureLabel(kindLabel, "KindLabel", "النوع:")
    '
    'colorLabel
    '
    SilaLabChrome.ConfigureLabel(colorLabel, "ColorLabel", "اللون:")
    '
    'orderLabel
    '
    SilaLabChrome.ConfigureLabel(orderLabel, "OrderLabel", "الترتيب:")
    '
    'NameEditor
    '
    SilaLabChrome.ConfigureEditor(Me.NameEditor, "NameEditor", "مثل EDTA")
    Me.NameEditor.Properties.MaxLength = 100
    '
    'KindEditor
    '
    SilaLabChrome.ConfigureEditor(Me.KindEditor, "KindEditor", "مثل Whole blood")
    Me.KindEditor.Properties.MaxLength = 50
    '
    'ColorEditor
    '
    SilaLabChrome.ConfigureEditor(Me.ColorEditor, "ColorEditor", "لون الغطاء، مثل Purple")
    Me.ColorEditor.Properties.MaxLength = 50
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
    Me.ActiveEditor.Text = "نشط"
    Me.ActiveEditor.Checked = True
    Me.ActiveEditor.Dock = System.Windows.Forms.DockStyle.Fill
    '
    'Editors
    '
    editorsLayout.Controls.Add(nameLabel, 0, 0)
    editorsLayout.Controls.Add(Me.NameEditor, 1, 0)
    editorsLayout.Controls.Add(orderLabel, 2, 0)
    editorsLayout.Controls.Add(Me.OrderEditor, 3, 0)
    editorsLayout.Controls.Add(kindLabel, 0, 1)
    editorsLayout.Controls.Add(Me.KindEditor, 1, 1)
    editorsLayout.Controls.Add(colorLabel, 2, 1)
    editorsLayout.Controls.Add(Me.ColorEditor, 3, 1)
    editorsLayout.Controls.Add(Me.ActiveEditor, 1, 2)
    Me.EditorsGroup.Controls.Add(editorsLayout)
    '
    'Body
    '
    Me.Body.Controls.Add(Me.Grid)
    Me.Body.Controls.Add(Me.EditorsGroup)
    '
    'Commands
    '
    SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
    SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ نوع الأنبوب المختار أو الجديد", "SaveSvg", resources, 100)
    SilaLabChrome.ConfigureCommand(Me.BtnNew, "BtnNew", "نوع جديد", "إدخال نوع أنبوب جديد", "NewSvg", resources, 110)
    Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnNew})
    '
    'StatusLabel
    '
    SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "اختر نوعًا لتعديله أو انقر «نوع جديد». لا يُحذف نوع؛ يُعطَّل بإلغاء «نشط».")
    '
    'FrmLabTubeTypes
    '
    SilaLabChrome.ApplyFormIdentity(Me, "FrmLabTubeTypes", "المختبر | أنواع الأنابيب", New System.Drawing.Size(820, 560), New System.Drawing.Size(720, 480))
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
