<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmQaidLineOptions
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmQaidLineOptions))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.LineGroup = New DevExpress.XtraEditors.GroupControl()
        Me.Editors = New System.Windows.Forms.TableLayoutPanel()
        Me.TreeCostLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreeCostName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.WorkOrderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.HarakaTypeLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GarmetraAmalHarakaType = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.ProjectLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ProjectName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.BranchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BranchName = New DevExpress.XtraEditors.TextEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Note = New DevExpress.XtraEditors.MemoEdit()
        Me.HiddenFields = New System.Windows.Forms.Panel()
        Me.TreeCostID = New DevExpress.XtraEditors.TextEdit()
        Me.GarmetraAmalID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectID = New DevExpress.XtraEditors.TextEdit()
        Me.ProjectItemID = New DevExpress.XtraEditors.TextEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.LineGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LineGroup.SuspendLayout()
        Me.Editors.SuspendLayout()
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.HiddenFields.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "خيارات إضافية للبند")
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "أبعاد السطر الاختيارية؛ «حفظ» يكتبها في السطر ويحفظه كما يُحفظ من الشبكة.")
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        SilaLabChrome.ConfigureGroup(Me.LineGroup, "LineGroup", "السطر")
        Me.LineGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Name = "Editors"
        Me.Editors.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Editors.Padding = New System.Windows.Forms.Padding(8, 6, 8, 4)
        Me.Editors.ColumnCount = 2
        Me.Editors.RowCount = 6
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.Editors.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        For rowIndex As Integer = 0 To 4
            Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Next
        Me.Editors.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        SilaLabChrome.ConfigureLabel(Me.TreeCostLabel, "TreeCostLabel", "مركز التكلفة :")
        ConfigurePicker(Me.TreeCostName, "TreeCostName", "مركز تكلفة السطر")
        SilaLabChrome.ConfigureLabel(Me.WorkOrderLabel, "WorkOrderLabel", "أمر العمل :")
        ConfigurePicker(Me.GarmetraAmalName, "GarmetraAmalName", "أمر عمل السطر (التصنيع)")
        SilaLabChrome.ConfigureLabel(Me.HarakaTypeLabel, "HarakaTypeLabel", "نوع الحركة :")
        SilaLabChrome.ConfigureCombo(Me.GarmetraAmalHarakaType, "GarmetraAmalHarakaType", "نوع حركة أمر العمل")
        Me.GarmetraAmalHarakaType.Properties.Items.AddRange(New Object() {"صرف مواد مباشرة", "تحميل عمل مباشر", "تكاليف صنع إضافية", "رصيد أول المدة"})
        SilaLabChrome.ConfigureLabel(Me.ProjectLabel, "ProjectLabel", "المشروع :")
        ConfigurePicker(Me.ProjectName, "ProjectName", "المشروع ثم بنده من النافذة نفسها")
        SilaLabChrome.ConfigureLabel(Me.BranchLabel, "BranchLabel", "الفرع :")
        SilaLabChrome.ConfigureEditor(Me.BranchName, "BranchName", "")
        Me.BranchName.Properties.ReadOnly = True
        Me.BranchName.TabStop = False
        Me.BranchName.ToolTip = "فرع القيد كله من رأسه؛ لا يُغيَّر من السطر"
        SilaLabChrome.ConfigureLabel(Me.NoteLabel, "NoteLabel", "البيان :")
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
        Me.Note.Name = "Note"
        Me.Note.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Note.Margin = New System.Windows.Forms.Padding(4)
        Me.Note.Properties.MaxLength = 4000
        Me.Note.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.Editors.Controls.Add(Me.TreeCostLabel, 0, 0)
        Me.Editors.Controls.Add(Me.TreeCostName, 1, 0)
        Me.Editors.Controls.Add(Me.WorkOrderLabel, 0, 1)
        Me.Editors.Controls.Add(Me.GarmetraAmalName, 1, 1)
        Me.Editors.Controls.Add(Me.HarakaTypeLabel, 0, 2)
        Me.Editors.Controls.Add(Me.GarmetraAmalHarakaType, 1, 2)
        Me.Editors.Controls.Add(Me.ProjectLabel, 0, 3)
        Me.Editors.Controls.Add(Me.ProjectName, 1, 3)
        Me.Editors.Controls.Add(Me.BranchLabel, 0, 4)
        Me.Editors.Controls.Add(Me.BranchName, 1, 4)
        Me.Editors.Controls.Add(Me.NoteLabel, 0, 5)
        Me.Editors.Controls.Add(Me.Note, 1, 5)
        Me.LineGroup.Controls.Add(Me.Editors)
        Me.HiddenFields.Name = "HiddenFields"
        Me.HiddenFields.Visible = False
        Me.HiddenFields.Size = New System.Drawing.Size(10, 10)
        ConfigureHiddenId(Me.TreeCostID, "TreeCostID")
        ConfigureHiddenId(Me.GarmetraAmalID, "GarmetraAmalID")
        ConfigureHiddenId(Me.ProjectID, "ProjectID")
        ConfigureHiddenId(Me.ProjectItemID, "ProjectItemID")
        Me.HiddenFields.Controls.AddRange(New System.Windows.Forms.Control() {Me.TreeCostID, Me.GarmetraAmalID, Me.ProjectID, Me.ProjectItemID})
        Me.Body.Controls.Add(Me.LineGroup)
        Me.Body.Controls.Add(Me.HiddenFields)
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(Me.BtnSave, "BtnSave", "حفظ", "حفظ (F10): يكتب الخيارات في السطر ويحفظه", "SaveSvg", resources, 96)
        Me.Commands.Controls.Add(Me.BtnSave)
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        SilaLabChrome.ApplyFormIdentity(Me, "FrmQaidLineOptions", "الحسابات | خيارات إضافية للبند", New System.Drawing.Size(580, 430), System.Drawing.Size.Empty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.TreeCostName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalHarakaType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BranchName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeCostID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GarmetraAmalID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectItemID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Editors.ResumeLayout(False)
        CType(Me.LineGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LineGroup.ResumeLayout(False)
        Me.HiddenFields.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents LineGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TreeCostLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents WorkOrderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents HarakaTypeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalHarakaType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Note As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents HiddenFields As System.Windows.Forms.Panel
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton

End Class
