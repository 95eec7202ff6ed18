<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabSpecimenTubes
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim designerResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabSpecimenTubes))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.TableLayoutPanel()
        Me.TestsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.TestsGrid = New DevExpress.XtraGrid.GridControl()
        Me.TestsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColSelected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTest = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTestStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTestTube = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTestTubeStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTestTubeType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTubeType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.BtnAutoTubes = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintAll = New DevExpress.XtraEditors.SimpleButton()
        Me.RepoSelected = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.TubesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.TubesGrid = New DevExpress.XtraGrid.GridControl()
        Me.TubesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColTubeCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTubeStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTubeTests = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTubeCollected = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColTubeReason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnNewTube = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddToTube = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRemoveFromTube = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrintLabel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRejectTube = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body.SuspendLayout()
        CType(Me.TestsGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TestsGroup.SuspendLayout()
        CType(Me.TestsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TestsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepoSelected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TubesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TubesGroup.SuspendLayout()
        CType(Me.TubesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TubesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "أنابيب الطلب")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "حدّد التحاليل في الجدول العلوي ثم اختر الإجراء؛ الأنبوب المختار في الجدول السفلي هو هدف الإضافة والطباعة والرفض.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        Me.Body.ColumnCount = 1
        Me.Body.RowCount = 2
        Me.Body.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.Body.Controls.Add(Me.TestsGroup, 0, 0)
        Me.Body.Controls.Add(Me.TubesGroup, 0, 1)
        '
        'TestsGroup
        '
        SilaLabChrome.ConfigureGroup(Me.TestsGroup, "TestsGroup", "تحاليل الطلب")
        Me.TestsGroup.Dock = DockStyle.Fill
        Me.TestsGroup.Controls.Add(Me.TestsGrid)
        '
        'TestsGrid
        '
        SilaLabChrome.ConfigureGrid(Me.TestsGrid, Me.TestsView, "TestsGrid", "TestsView", True)
        Me.TestsGrid.RepositoryItems.Add(Me.RepoSelected)
        Me.TestsView.OptionsBehavior.Editable = True
        '
        'ColSelected
        '
        Me.RepoSelected.Name = "RepoSelected"
        Me.RepoSelected.Caption = ""
        Me.ColSelected.Name = "ColSelected"
        Me.ColSelected.FieldName = "Selected"
        Me.ColSelected.Caption = "اختيار"
        Me.ColSelected.ColumnEdit = Me.RepoSelected
        Me.ColSelected.Visible = True
        Me.ColSelected.VisibleIndex = 0
        Me.ColSelected.Width = 60
        Me.ColSelected.MinWidth = 55
        Me.ColSelected.MaxWidth = 70
        '
        'ColTest
        '
        Me.ColTest.Name = "ColTest"
        Me.ColTest.FieldName = "TestName"
        Me.ColTest.Caption = "التحليل"
        Me.ColTest.Visible = True
        Me.ColTest.VisibleIndex = 1
        Me.ColTest.Width = 280
        Me.ColTest.MinWidth = 180
        Me.ColTest.OptionsColumn.AllowEdit = False
        '
        'ColTestStatus
        '
        Me.ColTestStatus.Name = "ColTestStatus"
        Me.ColTestStatus.FieldName = "Status"
        Me.ColTestStatus.Caption = "حالة التحليل"
        Me.ColTestStatus.Visible = True
        Me.ColTestStatus.VisibleIndex = 2
        Me.ColTestStatus.Width = 110
        Me.ColTestStatus.MinWidth = 95
        Me.ColTestStatus.OptionsColumn.AllowEdit = False
        '
        'ColTestTube
        '
        Me.ColTestTube.Name = "ColTestTube"
        Me.ColTestTube.FieldName = "SampleCode"
        Me.ColTestTube.Caption = "الأنبوب"
        Me.ColTestTube.Visible = True
        Me.ColTestTube.VisibleIndex = 3
        Me.ColTestTube.Width = 100
        Me.ColTestTube.MinWidth = 85
        Me.ColTestTube.OptionsColumn.AllowEdit = False
        '
        'ColTestTubeStatus
        '
        Me.ColTestTubeStatus.Name = "ColTestTubeStatus"
        Me.ColTestTubeStatus.FieldName = "SpecimenStatus"
        Me.ColTestTubeStatus.Caption = "حالة الأنبوب"
        Me.ColTestTubeStatus.Visible = True
        Me.ColTestTubeStatus.VisibleIndex = 4
        Me.ColTestTubeStatus.Width = 110
        Me.ColTestTubeStatus.MinWidth = 95
        Me.ColTestTubeStatus.OptionsColumn.AllowEdit = False
        '
        'ColTestTubeType
        '
        Me.ColTestTubeType.Name = "ColTestTubeType"
        Me.ColTestTubeType.FieldName = "TubeName"
        Me.ColTestTubeType.Caption = "نوع الأنبوب"
        Me.ColTestTubeType.Visible = True
        Me.ColTestTubeType.VisibleIndex = 5
        Me.ColTestTubeType.Width = 140
        Me.ColTestTubeType.MinWidth = 110
        Me.ColTestTubeType.OptionsColumn.AllowEdit = False
        Me.TestsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColSelected, Me.ColTest, Me.ColTestStatus, Me.ColTestTube, Me.ColTestTubeStatus, Me.ColTestTubeType})
        '
        'TubesGroup
        '
        SilaLabChrome.ConfigureGroup(Me.TubesGroup, "TubesGroup", "أنابيب الطلب")
        Me.TubesGroup.Dock = DockStyle.Fill
        Me.TubesGroup.Controls.Add(Me.TubesGrid)
        '
        'TubesGrid
        '
        SilaLabChrome.ConfigureGrid(Me.TubesGrid, Me.TubesView, "TubesGrid", "TubesView", True)
        '
        'ColTubeCode
        '
        Me.ColTubeCode.Name = "ColTubeCode"
        Me.ColTubeCode.FieldName = "SampleCode"
        Me.ColTubeCode.Caption = "رقم الأنبوب"
        Me.ColTubeCode.Visible = True
        Me.ColTubeCode.VisibleIndex = 0
        Me.ColTubeCode.Width = 100
        Me.ColTubeCode.MinWidth = 90
        '
        'ColTubeStatus
        '
        Me.ColTubeStatus.Name = "ColTubeStatus"
        Me.ColTubeStatus.FieldName = "SpecimenStatus"
        Me.ColTubeStatus.Caption = "الحالة"
        Me.ColTubeStatus.Visible = True
        Me.ColTubeStatus.VisibleIndex = 1
        Me.ColTubeStatus.Width = 100
        Me.ColTubeStatus.MinWidth = 90
        '
        'ColTubeTests
        '
        Me.ColTubeTests.Name = "ColTubeTests"
        Me.ColTubeTests.FieldName = "Tests"
        Me.ColTubeTests.Caption = "التحاليل في الأنبوب"
        Me.ColTubeTests.Visible = True
        Me.ColTubeTests.VisibleIndex = 2
        Me.ColTubeTests.Width = 330
        Me.ColTubeTests.MinWidth = 200
        '
        'ColTubeCollected
        '
        Me.ColTubeCollected.Name = "ColTubeCollected"
        Me.ColTubeCollected.FieldName = "CollectedAt"
        Me.ColTubeCollected.Caption = "وقت الجمع"
        Me.ColTubeCollected.Visible = True
        Me.ColTubeCollected.VisibleIndex = 3
        Me.ColTubeCollected.Width = 130
        Me.ColTubeCollected.MinWidth = 115
        Me.ColTubeCollected.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.ColTubeCollected.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        '
        'ColTubeReason
        '
        Me.ColTubeReason.Name = "ColTubeReason"
        Me.ColTubeReason.FieldName = "RejectionReason"
        Me.ColTubeReason.Caption = "ملاحظة الرفض"
        Me.ColTubeReason.Visible = True
        Me.ColTubeReason.VisibleIndex = 4
        Me.ColTubeReason.Width = 170
        Me.ColTubeReason.MinWidth = 120
        '
        'ColTubeType
        '
        Me.ColTubeType.Name = "ColTubeType"
        Me.ColTubeType.FieldName = "TubeName"
        Me.ColTubeType.Caption = "النوع"
        Me.ColTubeType.Visible = True
        Me.ColTubeType.VisibleIndex = 1
        Me.ColTubeType.Width = 140
        Me.ColTubeType.MinWidth = 110
        Me.TubesView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColTubeCode, Me.ColTubeType, Me.ColTubeStatus, Me.ColTubeTests, Me.ColTubeCollected, Me.ColTubeReason})
        For Each gridView In {Me.TestsView, Me.TubesView}
            For Each column As DevExpress.XtraGrid.Columns.GridColumn In gridView.Columns
                For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {column.AppearanceHeader, column.AppearanceCell}
                    appearance.Options.UseTextOptions = True
                    appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                    appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                Next
            Next
        Next
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", DockStyle.Bottom)
        '
        'BtnAutoTubes
        '
        SilaLabChrome.ConfigureCommand(Me.BtnAutoTubes, "BtnAutoTubes", "أنابيب تلقائية", "أنبوب لكل نوع تحتاجه التحاليل بلا أنبوب، ثم ملصق لكل أنبوب", "AutoTubesSvg", designerResources, 128)
        '
        'BtnNewTube
        '
        SilaLabChrome.ConfigureCommand(Me.BtnNewTube, "BtnNewTube", "أنبوب جديد للمحدد", "إنشاء أنبوب جديد للتحاليل المحددة وطباعة ملصقه", "NewTubeSvg", designerResources, 145)
        '
        'BtnAddToTube
        '
        SilaLabChrome.ConfigureCommand(Me.BtnAddToTube, "BtnAddToTube", "إضافة إلى الأنبوب", "إضافة التحاليل المحددة إلى الأنبوب المختار في الجدول السفلي", "LinkSvg", designerResources, 150)
        '
        'BtnRemoveFromTube
        '
        SilaLabChrome.ConfigureCommand(Me.BtnRemoveFromTube, "BtnRemoveFromTube", "إخراج من أنبوبه", "إخراج التحليل المحدد من أنبوبه (قبل حفظ نتيجته) مع سبب", "UnlinkSvg", designerResources, 130)
        '
        'BtnPrintLabel
        '
        SilaLabChrome.ConfigureCommand(Me.BtnPrintLabel, "BtnPrintLabel", "طباعة الملصق", "طباعة ملصق الأنبوب المختار", "LabelSvg", designerResources, 118)
        '
        'BtnPrintAll
        '
        SilaLabChrome.ConfigureCommand(Me.BtnPrintAll, "BtnPrintAll", "كل الملصقات", "طباعة ملصق لكل أنبوب نشط في الطلب", "AllLabelsSvg", designerResources, 112)
        '
        'BtnRejectTube
        '
        SilaLabChrome.ConfigureCommand(Me.BtnRejectTube, "BtnRejectTube", "رفض الأنبوب", "رفض الأنبوب المختار مع ملاحظة؛ تحاليله تحتاج أنبوبًا جديدًا", "RejectSvg", designerResources, 115)
        For Each commandButton In {Me.BtnAutoTubes, Me.BtnNewTube, Me.BtnAddToTube, Me.BtnRemoveFromTube, Me.BtnPrintLabel, Me.BtnPrintAll, Me.BtnRejectTube}
            commandButton.Tag = commandButton.Width
        Next
        Me.Commands.Controls.AddRange(New Control() {Me.BtnAutoTubes, Me.BtnNewTube, Me.BtnAddToTube, Me.BtnRemoveFromTube, Me.BtnPrintLabel, Me.BtnPrintAll, Me.BtnRejectTube})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "حدّد التحاليل ثم اختر: أنبوب جديد أو إضافة إلى الأنبوب المختار.")
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabSpecimenTubes", "المختبر | أنابيب الطلب", New Size(1180, 600), New Size(960, 520))
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.Body.ResumeLayout(False)
        CType(Me.TestsGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TestsGroup.ResumeLayout(False)
        CType(Me.TestsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TestsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepoSelected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TubesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TubesGroup.ResumeLayout(False)
        CType(Me.TubesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TubesView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TestsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TestsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TestsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColSelected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTestStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTestTube As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTestTubeStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTestTubeType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTubeType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnAutoTubes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RepoSelected As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents TubesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TubesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TubesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColTubeCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTubeStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTubeTests As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTubeCollected As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColTubeReason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnNewTube As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddToTube As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRemoveFromTube As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintLabel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRejectTube As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
