<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcMedicalPatientFile
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcMedicalPatientFile))
        Me.Filters = New System.Windows.Forms.TableLayoutPanel()
        Me.FromLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ToLabel = New DevExpress.XtraEditors.LabelControl()
        Me.SearchLabel = New DevExpress.XtraEditors.LabelControl()
        Me.ClinicLabel = New DevExpress.XtraEditors.LabelControl()
        Me.FromDate = New DevExpress.XtraEditors.DateEdit()
        Me.ToDate = New DevExpress.XtraEditors.DateEdit()
        Me.ClinicFilter = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SearchText = New DevExpress.XtraEditors.TextEdit()
        Me.ClinicFilterID = New DevExpress.XtraEditors.TextEdit()
        Me.KindSwitch = New System.Windows.Forms.FlowLayoutPanel()
        Me.KindAll = New DevExpress.XtraEditors.CheckButton()
        Me.KindVisits = New DevExpress.XtraEditors.CheckButton()
        Me.KindAdmissions = New DevExpress.XtraEditors.CheckButton()
        Me.KindInvoices = New DevExpress.XtraEditors.CheckButton()
        Me.KindResults = New DevExpress.XtraEditors.CheckButton()
        Me.KindAttachments = New DevExpress.XtraEditors.CheckButton()
        Me.FileGrid = New DevExpress.XtraGrid.GridControl()
        Me.FileView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.colKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDate = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colTitle = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colClinic = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colDoctor = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.colStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.Footer = New System.Windows.Forms.TableLayoutPanel()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnFirst = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOlder = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpen = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnForms = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnActivity = New DevExpress.XtraEditors.SimpleButton()
        Me.SuspendLayout()
        Me.Filters.SuspendLayout()
        Me.KindSwitch.SuspendLayout()
        Me.Footer.SuspendLayout()
        Me.Commands.SuspendLayout()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClinicFilter.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FileView, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Filters
        '
        Me.Filters.Name = "Filters"
        Me.Filters.Dock = System.Windows.Forms.DockStyle.Top
        Me.Filters.Height = 42
        Me.Filters.Padding = New System.Windows.Forms.Padding(6, 4, 6, 4)
        Me.Filters.ColumnCount = 8
        Me.Filters.RowCount = 1
        For index = 0 To 3
            Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
            Me.Filters.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Next
        Me.Filters.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureFilterLabel(Me.FromLabel, "FromLabel", "من تاريخ :")
        ConfigureFilterLabel(Me.ToLabel, "ToLabel", "إلى تاريخ :")
        ConfigureFilterLabel(Me.SearchLabel, "SearchLabel", "بحث :")
        ConfigureFilterLabel(Me.ClinicLabel, "ClinicLabel", "القسم :")
        Me.Filters.Controls.Add(Me.FromLabel, 0, 0)
        Me.Filters.Controls.Add(Me.ToLabel, 2, 0)
        Me.Filters.Controls.Add(Me.SearchLabel, 4, 0)
        Me.Filters.Controls.Add(Me.ClinicLabel, 6, 0)
        For Each [date] In New DevExpress.XtraEditors.DateEdit() {Me.FromDate, Me.ToDate}
            [date].Dock = System.Windows.Forms.DockStyle.Fill
            [date].Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
            [date].EditValue = Nothing
            [date].Properties.AutoHeight = False
            [date].Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
            [date].Properties.Buttons.Clear()
            [date].Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            [date].Properties.CalendarTimeProperties.Buttons.Clear()
            [date].Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
            [date].Properties.Mask.EditMask = "yyyy-MM-dd"
            [date].Properties.Mask.UseMaskAsDisplayFormat = True
        Next
        Me.FromDate.Name = "FromDate"
        Me.FromDate.TabIndex = 0
        Me.ToDate.Name = "ToDate"
        Me.ToDate.TabIndex = 1
        Me.Filters.Controls.Add(Me.FromDate, 1, 0)
        Me.Filters.Controls.Add(Me.ToDate, 3, 0)
        Me.SearchText.Name = "SearchText"
        Me.SearchText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SearchText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.SearchText.Properties.AutoHeight = False
        Me.SearchText.Properties.MaxLength = 200
        Me.SearchText.Properties.NullValuePrompt = "وصف السجل أو الطبيب أو القسم"
        Me.SearchText.TabIndex = 2
        Me.Filters.Controls.Add(Me.SearchText, 5, 0)
        Me.ClinicFilter.Name = "ClinicFilter"
        Me.ClinicFilter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClinicFilter.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ClinicFilter.EditValue = Nothing
        Me.ClinicFilter.Properties.AutoHeight = False
        Me.ClinicFilter.Properties.AllowNullInput = DevExpress.Utils.DefaultBoolean.True
        Me.ClinicFilter.Properties.Buttons.Clear()
        Me.ClinicFilter.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.ClinicFilter.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.ClinicFilter.Properties.NullValuePrompt = "كل الأقسام"
        Me.ClinicFilter.ToolTip = "اختيار القسم بالاسم"
        Me.ClinicFilter.TabIndex = 3
        Me.Filters.Controls.Add(Me.ClinicFilter, 7, 0)
        Me.ClinicFilterID.Name = "ClinicFilterID"
        Me.ClinicFilterID.Enabled = False
        Me.ClinicFilterID.Visible = False
        Me.ClinicFilterID.Size = New System.Drawing.Size(20, 20)
        Me.KindSwitch.Name = "KindSwitch"
        Me.KindSwitch.Dock = System.Windows.Forms.DockStyle.Top
        Me.KindSwitch.Height = 38
        Me.KindSwitch.Padding = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.KindSwitch.WrapContents = False
        ConfigureKindButton(Me.KindAll, "KindAll", "الكل", "AllSvg", resources)
        ConfigureKindButton(Me.KindVisits, "KindVisits", "الزيارات", "VisitsSvg", resources)
        ConfigureKindButton(Me.KindAdmissions, "KindAdmissions", "الدخول", "AdmissionsSvg", resources)
        ConfigureKindButton(Me.KindInvoices, "KindInvoices", "الفواتير", "InvoicesSvg", resources)
        ConfigureKindButton(Me.KindResults, "KindResults", "النتائج", "ResultsSvg", resources)
        ConfigureKindButton(Me.KindAttachments, "KindAttachments", "المرفقات", "AttachmentsSvg", resources)
        Me.KindAll.Checked = True
        Me.KindSwitch.Controls.AddRange(New System.Windows.Forms.Control() {Me.KindAll, Me.KindVisits, Me.KindAdmissions, Me.KindInvoices, Me.KindResults, Me.KindAttachments})
        Me.FileGrid.Name = "FileGrid"
        Me.FileGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileGrid.MainView = Me.FileView
        Me.FileGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FileView})
        Me.FileView.Name = "FileView"
        Me.FileView.GridControl = Me.FileGrid
        Me.FileView.OptionsBehavior.Editable = False
        Me.FileView.OptionsBehavior.ReadOnly = True
        Me.FileView.OptionsBehavior.AutoPopulateColumns = False
        Me.FileView.OptionsView.ShowGroupPanel = False
        Me.FileView.OptionsView.ShowIndicator = False
        Me.FileView.OptionsView.ColumnAutoWidth = True
        Me.FileView.OptionsCustomization.AllowGroup = False
        Me.FileView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.FileView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.FileView.RowHeight = 30
        For Each appearance As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {Me.FileView.Appearance.HeaderPanel, Me.FileView.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
        Me.FileView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.colKind, Me.colDate, Me.colTitle, Me.colClinic, Me.colDoctor, Me.colStatus})
        ConfigureColumn(Me.colKind, "colKind", "KindCaption", "النوع", 0, 90)
        ConfigureColumn(Me.colDate, "colDate", "Date", "التاريخ والوقت", 1, 140)
        ConfigureColumn(Me.colTitle, "colTitle", "Title", "البيان", 2, 230)
        ConfigureColumn(Me.colClinic, "colClinic", "Clinic", "القسم", 3, 120)
        ConfigureColumn(Me.colDoctor, "colDoctor", "Doctor", "الطبيب", 4, 140)
        ConfigureColumn(Me.colStatus, "colStatus", "Status", "الحالة", 5, 110)
        Me.Footer.Name = "Footer"
        Me.Footer.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Footer.Height = 47
        Me.Footer.ColumnCount = 2
        Me.Footer.RowCount = 1
        Me.Footer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 580.0!))
        Me.Footer.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Footer.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Commands.WrapContents = False
        Me.Commands.Padding = New System.Windows.Forms.Padding(0)
        ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث السجل", "RefreshSvg", resources)
        ConfigureCommand(Me.BtnFirst, "BtnFirst", "الأحدث", "أحدث السجلات", "RefreshSvg", resources)
        Me.BtnFirst.Visible = False
        ConfigureCommand(Me.BtnOlder, "BtnOlder", "الأقدم", "السجلات الأقدم لهذا النوع", "OlderSvg", resources)
        Me.BtnOlder.Enabled = False
        ConfigureCommand(Me.BtnOpen, "BtnOpen", "فتح", "فتح السجل المحدد (Enter)", "OpenSvg", resources)
        Me.BtnOpen.Enabled = False
        ConfigureCommand(Me.BtnForms, "BtnForms", "النماذج الطبية", "ورقة الخروج ولجنة الأورام وسجل الأورام", "FormsSvg", resources)
        ConfigureCommand(Me.BtnActivity, "BtnActivity", "النشاط", "النشاط الطبي للحالة", "ActivitySvg", resources)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnRefresh, Me.BtnFirst, Me.BtnOlder, Me.BtnOpen, Me.BtnForms, Me.BtnActivity})
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Text = "لم يتم تحميل الملف"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(8, 2, 8, 2)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.Footer.Controls.Add(Me.Commands, 0, 0)
        Me.Footer.Controls.Add(Me.StatusLabel, 1, 0)
        Me.Controls.Add(Me.FileGrid)
        Me.Controls.Add(Me.KindSwitch)
        Me.Controls.Add(Me.Filters)
        Me.Controls.Add(Me.Footer)
        Me.Controls.Add(Me.ClinicFilterID)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Name = "UcMedicalPatientFile"
        Me.Size = New System.Drawing.Size(1100, 650)
        CType(Me.FileView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FileGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClinicFilter.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FromDate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Commands.ResumeLayout(False)
        Me.Footer.ResumeLayout(False)
        Me.KindSwitch.ResumeLayout(False)
        Me.Filters.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Filters As TableLayoutPanel
    Friend WithEvents FromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClinicLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ClinicFilterID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ClinicFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KindSwitch As FlowLayoutPanel
    Friend WithEvents KindAll As DevExpress.XtraEditors.CheckButton
    Friend WithEvents KindVisits As DevExpress.XtraEditors.CheckButton
    Friend WithEvents KindAdmissions As DevExpress.XtraEditors.CheckButton
    Friend WithEvents KindInvoices As DevExpress.XtraEditors.CheckButton
    Friend WithEvents KindResults As DevExpress.XtraEditors.CheckButton
    Friend WithEvents KindAttachments As DevExpress.XtraEditors.CheckButton
    Friend WithEvents FileGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents FileView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTitle As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colClinic As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDoctor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Footer As TableLayoutPanel
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFirst As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOlder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnForms As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnActivity As DevExpress.XtraEditors.SimpleButton
End Class
