<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMedicalServiceExecution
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalServiceExecution))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.WorkTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.DocumentationPage = New DevExpress.XtraTab.XtraTabPage()
        Me.DocumentationEditor = New DevExpress.XtraEditors.MemoEdit()
        Me.EvidencePage = New DevExpress.XtraTab.XtraTabPage()
        Me.EvidenceGrid = New DevExpress.XtraGrid.GridControl()
        Me.EvidenceView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colFileName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colFileType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colSaveDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HistoryPage = New DevExpress.XtraTab.XtraTabPage()
        Me.HistoryGrid = New DevExpress.XtraGrid.GridControl()
        Me.HistoryView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ReasonMemo = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.colHistoryCreatedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistoryEventType = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistoryNewStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistoryReason = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colHistoryCreatedBy = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnComplete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLab = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnArchive = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.WorkflowGuidance = New DevExpress.XtraEditors.LabelControl()
        Me.SuspendLayout()
        CType(Me.WorkTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DocumentationEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EvidenceGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EvidenceView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HistoryView, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 6, 10, 0)
        Me.HeaderLabel.Text = resources.GetString("Title")
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.DescriptionLabel.Text = ""
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold)
        Me.StatusLabel.Appearance.Options.UseFont = True
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.StatusLabel.Height = 26
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 4)
        Me.StatusLabel.Text = resources.GetString("NotLoaded")
        '
        'WorkTabs
        '
        Me.WorkTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConfigurePage(Me.DocumentationPage, "DocumentationPage", "النتيجة والملاحظات", "ResultsSvg", resources)
        Me.ConfigurePage(Me.EvidencePage, "EvidencePage", resources.GetString("Archive"), "AttachmentsSvg", resources)
        Me.ConfigurePage(Me.HistoryPage, "HistoryPage", resources.GetString("History"), "ActivitySvg", resources)
        Me.WorkTabs.Name = "WorkTabs"
        Me.WorkTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.DocumentationPage, Me.EvidencePage, Me.HistoryPage})
        '
        'DocumentationEditor
        '
        Me.DocumentationEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DocumentationEditor.Name = "DocumentationEditor"
        Me.DocumentationEditor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DocumentationEditor.Properties.MaxLength = 20000
        Me.DocumentationEditor.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DocumentationPage.Controls.Add(Me.DocumentationEditor)
        '
        'EvidencePage
        '
        Me.ConfigureGrid(Me.EvidenceGrid, Me.EvidenceView, "EvidenceGrid", "EvidenceView")
        Me.EvidenceView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colFileName, Me.colFileType, Me.colSaveDate})
        Me.ConfigureColumn(Me.colFileName, "colFileName", "FileName", resources.GetString("FileName"), 0, 500)
        Me.ConfigureColumn(Me.colFileType, "colFileType", "FileType", resources.GetString("FileType"), 1, 120)
        Me.ConfigureColumn(Me.colSaveDate, "colSaveDate", "SaveDate", resources.GetString("FileDate"), 2, 150)
        Me.colSaveDate.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colSaveDate.DisplayFormat.FormatString = "yyyy-MM-dd"
        Me.EvidencePage.Controls.Add(Me.EvidenceGrid)
        '
        'HistoryPage
        '
        Me.ConfigureGrid(Me.HistoryGrid, Me.HistoryView, "HistoryGrid", "HistoryView")
        Me.HistoryGrid.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.ReasonMemo})
        Me.HistoryView.OptionsView.RowAutoHeight = True
        Me.HistoryView.OptionsView.ColumnAutoWidth = False
        Me.HistoryView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colHistoryCreatedAt, Me.colHistoryEventType, Me.colHistoryNewStatus, Me.colHistoryReason, Me.colHistoryCreatedBy})
        Me.ConfigureColumn(Me.colHistoryCreatedAt, "colHistoryCreatedAt", "CreatedAt", resources.GetString("HistoryDate"), 0, 155)
        Me.ConfigureColumn(Me.colHistoryEventType, "colHistoryEventType", "EventType", resources.GetString("HistoryAction"), 1, 155)
        Me.ConfigureColumn(Me.colHistoryNewStatus, "colHistoryNewStatus", "NewStatus", resources.GetString("HistoryStatus"), 2, 155)
        Me.ConfigureColumn(Me.colHistoryReason, "colHistoryReason", "Reason", resources.GetString("HistoryReason"), 3, 330)
        Me.ConfigureColumn(Me.colHistoryCreatedBy, "colHistoryCreatedBy", "CreatedBy", resources.GetString("HistoryUser"), 4, 155)
        Me.colHistoryReason.ColumnEdit = Me.ReasonMemo
        Me.colHistoryCreatedAt.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.colHistoryCreatedAt.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.HistoryPage.Controls.Add(Me.HistoryGrid)
        '
        'Commands
        '
        Me.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", resources.GetString("Save"), "SaveSvg", resources)
        Me.ConfigureCommand(Me.BtnComplete, "BtnComplete", "حفظ وإنهاء", resources.GetString("Complete"), "CompleteSvg", resources)
        Me.ConfigureCommand(Me.BtnLab, "BtnLab", "النتيجة", resources.GetString("Lab"), "ResultsSvg", resources)
        Me.ConfigureCommand(Me.BtnArchive, "BtnArchive", "المرفقات", resources.GetString("Archive"), "AttachmentsSvg", resources)
        Me.ConfigureCommand(Me.BtnCancel, "BtnCancel", "إلغاء الخدمة", resources.GetString("Cancel"), "CancelSvg", resources)
        Me.ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", resources.GetString("Refresh"), "RefreshSvg", resources)
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Commands.ColumnCount = 7
        Me.Commands.RowCount = 1
        For i As Integer = 0 To 5
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Controls.Add(Me.BtnSave, 0, 0)
        Me.Commands.Controls.Add(Me.BtnComplete, 1, 0)
        Me.Commands.Controls.Add(Me.BtnLab, 2, 0)
        Me.Commands.Controls.Add(Me.BtnArchive, 3, 0)
        Me.Commands.Controls.Add(Me.BtnCancel, 4, 0)
        Me.Commands.Controls.Add(Me.BtnRefresh, 5, 0)
        '
        'WorkflowGuidance
        '
        Me.WorkflowGuidance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.WorkflowGuidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.WorkflowGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        Me.WorkflowGuidance.Appearance.Options.UseTextOptions = True
        Me.WorkflowGuidance.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WorkflowGuidance.Height = 32
        Me.WorkflowGuidance.Name = "WorkflowGuidance"
        Me.WorkflowGuidance.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.WorkflowGuidance.Text = "افتح خدمة من قائمة القسم."
        Me.WorkflowGuidance.ToolTip = Me.WorkflowGuidance.Text
        '
        'FrmMedicalServiceExecution
        '
        Me.Controls.Add(Me.WorkTabs)
        Me.Controls.Add(Me.WorkflowGuidance)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.HistoryView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HistoryGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EvidenceView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EvidenceGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DocumentationEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WorkTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 640)
        Me.MinimumSize = New System.Drawing.Size(840, 520)
        Me.KeyPreview = True
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.Name = "FrmMedicalServiceExecution"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | " & resources.GetString("Title")
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WorkTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DocumentationPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DocumentationEditor As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents EvidencePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents EvidenceGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents EvidenceView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colFileName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFileType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSaveDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnComplete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents HistoryPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents HistoryGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents HistoryView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ReasonMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents colHistoryCreatedAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHistoryEventType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHistoryNewStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHistoryReason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colHistoryCreatedBy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents WorkflowGuidance As DevExpress.XtraEditors.LabelControl
End Class
