<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPrescription
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPrescription))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.ContextGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ContextTable = New System.Windows.Forms.TableLayoutPanel()
        Me.PatientLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PatientText = New DevExpress.XtraEditors.TextEdit()
        Me.DoctorLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DoctorText = New DevExpress.XtraEditors.TextEdit()
        Me.StartLabel = New DevExpress.XtraEditors.LabelControl()
        Me.TreatmentStart = New DevExpress.XtraEditors.DateEdit()
        Me.NoteLabel = New DevExpress.XtraEditors.LabelControl()
        Me.doc_note = New DevExpress.XtraEditors.MemoEdit()
        Me.GridControl1 = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.G_LineNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_MedicationName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Dose = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Route = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Frquency = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Duration = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_Quantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_LineStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.G_StartAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StartAtEdit = New DevExpress.XtraEditors.Repository.RepositoryItemDateEdit()
        Me.DoseCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.RouteCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.FrequencyCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.DurationCombo = New DevExpress.XtraEditors.Repository.RepositoryItemComboBox()
        Me.QuantitySpin = New DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit()
        Me.TextRepository = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnAddMedicines = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnAddOther = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDeleteLine = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnPrint = New DevExpress.XtraEditors.SimpleButton()
        Me.btn_clear = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PrescriptionBar = New DevExpress.XtraEditors.PanelControl()
        Me.PrescriptionListLabel = New DevExpress.XtraEditors.LabelControl()
        Me.PrescriptionListLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.BtnNewPrescription = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ContextGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextGroup.SuspendLayout()
        Me.ContextTable.SuspendLayout()
        CType(Me.PatientText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DoctorText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreatmentStart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreatmentStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.doc_note.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DoseCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RouteCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FrequencyCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DurationCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuantitySpin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartAtEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartAtEdit.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextRepository, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrescriptionBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PrescriptionListLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrescriptionBar.SuspendLayout()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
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
        Me.HeaderLabel.Text = "الوصفة الطبية"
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
        Me.DescriptionLabel.Text = "أضف الأدوية دفعة واحدة، ثم اختر الجرعة والطريق والتكرار والمدة لكل دواء؛ عند الحف" &
    "ظ يتكوّن جدول العلاج للتمريض وطلب الصيدلية."
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'ContextGroup
        '
        Me.ContextGroup.Name = "ContextGroup"
        Me.ContextGroup.Text = "بيانات الوصفة"
        Me.ContextGroup.Padding = New System.Windows.Forms.Padding(2)
        Me.ContextGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.ContextGroup.AppearanceCaption.Options.UseFont = True
        Me.ContextGroup.Dock = System.Windows.Forms.DockStyle.Top
        Me.ContextGroup.Height = 116
        '
        'ContextTable
        '
        Me.ContextTable.Name = "ContextTable"
        Me.ContextTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContextTable.Padding = New System.Windows.Forms.Padding(8, 4, 8, 2)
        Me.ContextTable.ColumnCount = 6
        Me.ContextTable.RowCount = 3
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.ContextTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 30.0!))
        Me.ContextTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ContextTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 44.0!))
        Me.ContextTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'PatientLabel
        '
        Me.PatientLabel.Name = "PatientLabel"
        Me.PatientLabel.Text = "المريض :"
        Me.PatientLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.PatientLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PatientLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PatientLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.PatientLabel.Appearance.Options.UseTextOptions = True
        '
        'PatientText
        '
        Me.PatientText.Name = "PatientText"
        Me.PatientText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PatientText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PatientText.Properties.AutoHeight = False
        Me.PatientText.Properties.ReadOnly = True
        Me.PatientText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PatientText.Properties.Appearance.Options.UseTextOptions = True
        Me.PatientText.TabStop = False
        '
        'DoctorLabel
        '
        Me.DoctorLabel.Name = "DoctorLabel"
        Me.DoctorLabel.Text = "الطبيب :"
        Me.DoctorLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoctorLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.DoctorLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DoctorLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DoctorLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.DoctorLabel.Appearance.Options.UseTextOptions = True
        '
        'DoctorText
        '
        Me.DoctorText.Name = "DoctorText"
        Me.DoctorText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DoctorText.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.DoctorText.Properties.AutoHeight = False
        Me.DoctorText.Properties.ReadOnly = True
        Me.DoctorText.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DoctorText.Properties.Appearance.Options.UseTextOptions = True
        Me.DoctorText.TabStop = False
        '
        'StartLabel
        '
        Me.StartLabel.Name = "StartLabel"
        Me.StartLabel.Text = "بداية العلاج :"
        Me.StartLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.StartLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.StartLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StartLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StartLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.StartLabel.Appearance.Options.UseTextOptions = True
        '
        'TreatmentStart
        '
        Me.TreatmentStart.Name = "TreatmentStart"
        Me.TreatmentStart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreatmentStart.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TreatmentStart.Properties.AutoHeight = False
        Me.TreatmentStart.Properties.Buttons.Clear()
        Me.TreatmentStart.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.TreatmentStart.Properties.CalendarTimeEditing = DevExpress.Utils.DefaultBoolean.True
        Me.TreatmentStart.Properties.Mask.EditMask = "yyyy-MM-dd HH:mm"
        Me.TreatmentStart.Properties.Mask.UseMaskAsDisplayFormat = True
        Me.TreatmentStart.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreatmentStart.Properties.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.TreatmentStart.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TreatmentStart.Properties.EditFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.TreatmentStart.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreatmentStart.Properties.Appearance.Options.UseTextOptions = True
        Me.TreatmentStart.ToolTip = "أول جرعة لكل دواء جديد = أول موعد من مواعيد التكرار بعد هذا الوقت"
        '
        'NoteLabel
        '
        Me.NoteLabel.Name = "NoteLabel"
        Me.NoteLabel.Text = "ملاحظة الطبيب :"
        Me.NoteLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoteLabel.Margin = New System.Windows.Forms.Padding(3)
        Me.NoteLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.NoteLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.NoteLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.NoteLabel.Appearance.Options.UseTextOptions = True
        '
        'doc_note
        '
        Me.doc_note.Name = "doc_note"
        Me.doc_note.Dock = System.Windows.Forms.DockStyle.Fill
        Me.doc_note.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.doc_note.Properties.NullValuePrompt = "تُطبع أسفل الوصفة (اختياري)"
        '
        'ContextTable
        '
        Me.ContextTable.Controls.Add(Me.PatientLabel, 0, 0)
        Me.ContextTable.Controls.Add(Me.PatientText, 1, 0)
        Me.ContextTable.Controls.Add(Me.DoctorLabel, 2, 0)
        Me.ContextTable.Controls.Add(Me.DoctorText, 3, 0)
        Me.ContextTable.Controls.Add(Me.StartLabel, 4, 0)
        Me.ContextTable.Controls.Add(Me.TreatmentStart, 5, 0)
        Me.ContextTable.Controls.Add(Me.NoteLabel, 0, 1)
        Me.ContextTable.Controls.Add(Me.doc_note, 1, 1)
        Me.ContextTable.SetColumnSpan(Me.doc_note, 5)

        Me.ContextGroup.Controls.Add(Me.ContextTable)
        '
        'PrescriptionBar
        '
        Me.PrescriptionBar.Name = "PrescriptionBar"
        Me.PrescriptionBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PrescriptionBar.Height = 38
        Me.PrescriptionBar.Padding = New System.Windows.Forms.Padding(8, 6, 8, 6)
        Me.PrescriptionBar.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.PrescriptionBar.Visible = False
        '
        'PrescriptionListLabel
        '
        Me.PrescriptionListLabel.Name = "PrescriptionListLabel"
        Me.PrescriptionListLabel.Text = "الوصفات:"
        Me.PrescriptionListLabel.Dock = System.Windows.Forms.DockStyle.Right
        Me.PrescriptionListLabel.Width = 62
        Me.PrescriptionListLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.PrescriptionListLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.PrescriptionListLabel.Appearance.Options.UseFont = True
        Me.PrescriptionListLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.PrescriptionListLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.PrescriptionListLabel.Appearance.Options.UseTextOptions = True
        '
        'PrescriptionListLookup
        '
        Me.PrescriptionListLookup.Name = "PrescriptionListLookup"
        Me.PrescriptionListLookup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PrescriptionListLookup.TabStop = True
        Me.PrescriptionListLookup.Properties.DisplayMember = "DisplayText"
        Me.PrescriptionListLookup.Properties.ValueMember = "PrescriptionID"
        Me.PrescriptionListLookup.Properties.NullText = "وصفة جديدة غير محفوظة"
        Me.PrescriptionListLookup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.PrescriptionListLookup.Properties.ShowHeader = False
        Me.PrescriptionListLookup.Properties.PopupWidth = 460
        Me.PrescriptionListLookup.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayText", "الوصفة", 440)})
        '
        'BtnNewPrescription
        '
        Me.BtnNewPrescription.Name = "BtnNewPrescription"
        Me.BtnNewPrescription.AccessibleName = "وصفة جديدة"
        Me.BtnNewPrescription.Text = "وصفة جديدة"
        Me.BtnNewPrescription.ToolTip = "بدء وصفة جديدة لهذه المتابعة؛ تُنشأ عند أول حفظ"
        Me.BtnNewPrescription.Dock = System.Windows.Forms.DockStyle.Left
        Me.BtnNewPrescription.Width = 118
        Me.BtnNewPrescription.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNewPrescription.ImageOptions.SvgImage = CType(resources.GetObject("BtnNewPrescription.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNewPrescription.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.BtnNewPrescription.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'PrescriptionBar
        '
        Me.PrescriptionBar.Controls.Add(Me.PrescriptionListLookup)
        Me.PrescriptionBar.Controls.Add(Me.BtnNewPrescription)
        Me.PrescriptionBar.Controls.Add(Me.PrescriptionListLabel)
        '
        'GridControl1
        '
        Me.GridControl1.Name = "GridControl1"
        Me.GridControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GridControl1.MainView = Me.GridView1
        Me.GridControl1.ViewCollection.Add(Me.GridView1)
        Me.GridControl1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DoseCombo, Me.RouteCombo, Me.FrequencyCombo, Me.DurationCombo, Me.QuantitySpin, Me.TextRepository, Me.StartAtEdit})
        '
        'GridView1
        '
        Me.GridView1.Name = "GridView1"
        Me.GridView1.GridControl = Me.GridControl1
        Me.GridView1.OptionsBehavior.Editable = True
        Me.GridView1.OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.False
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.OptionsView.ShowIndicator = False
        Me.GridView1.OptionsView.ColumnAutoWidth = True
        Me.GridView1.OptionsCustomization.AllowGroup = False
        Me.GridView1.OptionsCustomization.AllowSort = False
        Me.GridView1.OptionsNavigation.EnterMoveNextColumn = True
        Me.GridView1.OptionsSelection.EnableAppearanceFocusedCell = True
        Me.GridView1.RowHeight = 30
        Me.GridView1.NewItemRowText = "اضغط «إضافة أدوية» (Insert) لإضافة الأدوية من الصيدلية"
        '
        'G_LineNo
        '
        Me.G_LineNo.Name = "G_LineNo"
        Me.G_LineNo.FieldName = "LineNo"
        Me.G_LineNo.Caption = "م"
        Me.G_LineNo.Visible = True
        Me.G_LineNo.VisibleIndex = 0
        Me.G_LineNo.Width = 45
        Me.G_LineNo.MinWidth = 40
        Me.G_LineNo.AppearanceHeader.Options.UseTextOptions = True
        Me.G_LineNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_LineNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_LineNo.AppearanceCell.Options.UseTextOptions = True
        Me.G_LineNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_LineNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_LineNo.UnboundType = DevExpress.Data.UnboundColumnType.Integer
        Me.G_LineNo.OptionsColumn.AllowEdit = False
        Me.G_LineNo.OptionsColumn.AllowFocus = False
        '
        'G_MedicationName
        '
        Me.G_MedicationName.Name = "G_MedicationName"
        Me.G_MedicationName.FieldName = "MedicationName"
        Me.G_MedicationName.Caption = "Medication"
        Me.G_MedicationName.Visible = True
        Me.G_MedicationName.VisibleIndex = 1
        Me.G_MedicationName.Width = 260
        Me.G_MedicationName.MinWidth = 180
        Me.G_MedicationName.AppearanceHeader.Options.UseTextOptions = True
        Me.G_MedicationName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_MedicationName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_MedicationName.AppearanceCell.Options.UseTextOptions = True
        Me.G_MedicationName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_MedicationName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_MedicationName.ColumnEdit = Me.TextRepository
        '
        'G_Dose
        '
        Me.G_Dose.Name = "G_Dose"
        Me.G_Dose.FieldName = "Dose"
        Me.G_Dose.Caption = "Dose"
        Me.G_Dose.Visible = True
        Me.G_Dose.VisibleIndex = 2
        Me.G_Dose.Width = 110
        Me.G_Dose.MinWidth = 90
        Me.G_Dose.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Dose.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Dose.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Dose.AppearanceCell.Options.UseTextOptions = True
        Me.G_Dose.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Dose.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Dose.ColumnEdit = Me.DoseCombo
        '
        'G_Route
        '
        Me.G_Route.Name = "G_Route"
        Me.G_Route.FieldName = "Route"
        Me.G_Route.Caption = "Route"
        Me.G_Route.Visible = True
        Me.G_Route.VisibleIndex = 3
        Me.G_Route.Width = 100
        Me.G_Route.MinWidth = 90
        Me.G_Route.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Route.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Route.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Route.AppearanceCell.Options.UseTextOptions = True
        Me.G_Route.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Route.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Route.ColumnEdit = Me.RouteCombo
        '
        'G_Frquency
        '
        Me.G_Frquency.Name = "G_Frquency"
        Me.G_Frquency.FieldName = "Frquency"
        Me.G_Frquency.Caption = "Frequency"
        Me.G_Frquency.Visible = True
        Me.G_Frquency.VisibleIndex = 4
        Me.G_Frquency.Width = 110
        Me.G_Frquency.MinWidth = 90
        Me.G_Frquency.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Frquency.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Frquency.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Frquency.AppearanceCell.Options.UseTextOptions = True
        Me.G_Frquency.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Frquency.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Frquency.ColumnEdit = Me.FrequencyCombo
        '
        'G_Duration
        '
        Me.G_Duration.Name = "G_Duration"
        Me.G_Duration.FieldName = "Duration"
        Me.G_Duration.Caption = "Duration"
        Me.G_Duration.Visible = True
        Me.G_Duration.VisibleIndex = 5
        Me.G_Duration.Width = 100
        Me.G_Duration.MinWidth = 90
        Me.G_Duration.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Duration.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Duration.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Duration.AppearanceCell.Options.UseTextOptions = True
        Me.G_Duration.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Duration.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Duration.ColumnEdit = Me.DurationCombo
        '
        'G_Quantity
        '
        Me.G_Quantity.Name = "G_Quantity"
        Me.G_Quantity.FieldName = "PresQuantity"
        Me.G_Quantity.Caption = "Quantity"
        Me.G_Quantity.Visible = True
        Me.G_Quantity.VisibleIndex = 6
        Me.G_Quantity.Width = 80
        Me.G_Quantity.MinWidth = 70
        Me.G_Quantity.AppearanceHeader.Options.UseTextOptions = True
        Me.G_Quantity.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Quantity.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Quantity.AppearanceCell.Options.UseTextOptions = True
        Me.G_Quantity.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_Quantity.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_Quantity.ColumnEdit = Me.QuantitySpin
        Me.G_Quantity.ToolTip = "كمية الصيدلية بوحدة الصنف (علبة/قطعة)؛ الافتراضي 1 ويمكن تعديلها"
        '
        'G_LineStatus
        '
        Me.G_LineStatus.Name = "G_LineStatus"
        Me.G_LineStatus.FieldName = "LineStatus"
        Me.G_LineStatus.Caption = "الحالة"
        Me.G_LineStatus.Visible = True
        Me.G_LineStatus.VisibleIndex = 7
        Me.G_LineStatus.Width = 170
        Me.G_LineStatus.MinWidth = 120
        Me.G_LineStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.G_LineStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_LineStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_LineStatus.AppearanceCell.Options.UseTextOptions = True
        Me.G_LineStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_LineStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_LineStatus.UnboundType = DevExpress.Data.UnboundColumnType.String
        Me.G_LineStatus.OptionsColumn.AllowEdit = False
        Me.G_LineStatus.OptionsColumn.AllowFocus = False
        '
        'G_StartAt
        '
        Me.G_StartAt.Name = "G_StartAt"
        Me.G_StartAt.FieldName = "LineStartAt"
        Me.G_StartAt.Caption = "بداية الدواء"
        Me.G_StartAt.Visible = True
        Me.G_StartAt.VisibleIndex = 8
        Me.G_StartAt.Width = 140
        Me.G_StartAt.MinWidth = 120
        Me.G_StartAt.AppearanceHeader.Options.UseTextOptions = True
        Me.G_StartAt.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_StartAt.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_StartAt.AppearanceCell.Options.UseTextOptions = True
        Me.G_StartAt.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.G_StartAt.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.G_StartAt.UnboundType = DevExpress.Data.UnboundColumnType.DateTime
        Me.G_StartAt.ColumnEdit = Me.StartAtEdit
        Me.G_StartAt.ToolTip = "تاريخ ووقت أول جرعة لهذا الدواء؛ يبدأ من وقت بداية العلاج ويمكن تعديله لكل دواء"
        '
        'GridView1 columns
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.G_LineNo, Me.G_MedicationName, Me.G_Dose, Me.G_Route, Me.G_Frquency, Me.G_Duration, Me.G_Quantity, Me.G_LineStatus, Me.G_StartAt})
        '
        'StartAtEdit
        '
        Me.StartAtEdit.Name = "StartAtEdit"
        Me.StartAtEdit.AutoHeight = False
        Me.StartAtEdit.Buttons.Clear()
        Me.StartAtEdit.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.StartAtEdit.CalendarTimeEditing = DevExpress.Utils.DefaultBoolean.True
        Me.StartAtEdit.Mask.EditMask = "yyyy-MM-dd HH:mm"
        Me.StartAtEdit.Mask.UseMaskAsDisplayFormat = True
        Me.StartAtEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StartAtEdit.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.StartAtEdit.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.StartAtEdit.EditFormat.FormatString = "yyyy-MM-dd HH:mm"
        '
        'Combo editors
        '
        Me.DoseCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.DoseCombo.Buttons.Clear()
        Me.DoseCombo.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.DoseCombo.AutoComplete = True
        Me.RouteCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.RouteCombo.Buttons.Clear()
        Me.RouteCombo.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.RouteCombo.AutoComplete = True
        Me.FrequencyCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.FrequencyCombo.Buttons.Clear()
        Me.FrequencyCombo.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.FrequencyCombo.AutoComplete = True
        Me.DurationCombo.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.DurationCombo.Buttons.Clear()
        Me.DurationCombo.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.DurationCombo.AutoComplete = True
        '
        'DoseCombo
        '
        Me.DoseCombo.Name = "DoseCombo"
        '
        'RouteCombo
        '
        Me.RouteCombo.Name = "RouteCombo"
        '
        'FrequencyCombo
        '
        Me.FrequencyCombo.Name = "FrequencyCombo"
        '
        'DurationCombo
        '
        Me.DurationCombo.Name = "DurationCombo"
        '
        'QuantitySpin
        '
        Me.QuantitySpin.Name = "QuantitySpin"
        Me.QuantitySpin.MinValue = 0D
        Me.QuantitySpin.MaxValue = 100000D
        Me.QuantitySpin.IsFloatValue = True
        Me.QuantitySpin.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.QuantitySpin.DisplayFormat.FormatString = "0.###"
        Me.QuantitySpin.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.QuantitySpin.EditFormat.FormatString = "0.###"
        Me.QuantitySpin.Buttons.Clear()
        Me.QuantitySpin.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down))
        Me.QuantitySpin.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Up))
        '
        'TextRepository
        '
        Me.TextRepository.Name = "TextRepository"
        '
        'Inline editors text alignment
        '
        Me.DoseCombo.Appearance.Options.UseTextOptions = True
        Me.DoseCombo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RouteCombo.Appearance.Options.UseTextOptions = True
        Me.RouteCombo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.FrequencyCombo.Appearance.Options.UseTextOptions = True
        Me.FrequencyCombo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.DurationCombo.Appearance.Options.UseTextOptions = True
        Me.DurationCombo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuantitySpin.Appearance.Options.UseTextOptions = True
        Me.QuantitySpin.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TextRepository.Appearance.Options.UseTextOptions = True
        Me.TextRepository.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.StartAtEdit.Appearance.Options.UseTextOptions = True
        Me.StartAtEdit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        '
        'GridView1 header/cells
        '
        Me.GridView1.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.GridView1.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.GridView1.Appearance.Row.Options.UseTextOptions = True
        Me.GridView1.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.GridView1.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center

        Me.Body.Controls.Add(Me.GridControl1)
        Me.Body.Controls.Add(Me.ContextGroup)
        Me.Body.Controls.Add(Me.PrescriptionBar)
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
        Me.Commands.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Commands.WrapContents = False
        '
        'BtnAddMedicines
        '
        Me.BtnAddMedicines.Name = "BtnAddMedicines"
        Me.BtnAddMedicines.AccessibleName = "إضافة أدوية"
        Me.BtnAddMedicines.Text = "إضافة أدوية"
        Me.BtnAddMedicines.ToolTip = "اختيار عدة أدوية من الصيدلية دفعة واحدة (Insert)"
        Me.BtnAddMedicines.Size = New System.Drawing.Size(135, 41)
        Me.BtnAddMedicines.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAddMedicines.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddMedicines.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAddMedicines.Appearance.Options.UseFont = True
        Me.BtnAddMedicines.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddMedicines.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddMedicines.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddMedicines.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnAddOther
        '
        Me.BtnAddOther.Name = "BtnAddOther"
        Me.BtnAddOther.AccessibleName = "دواء خارج المخزون"
        Me.BtnAddOther.Text = "دواء خارج المخزون"
        Me.BtnAddOther.ToolTip = "دواء غير موجود في الصيدلية (يحضره المريض)؛ يُطبع ويدخل جدول العلاج ولا يدخل فاتو" &
    "رة الصيدلية"
        Me.BtnAddOther.Size = New System.Drawing.Size(135, 41)
        Me.BtnAddOther.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnAddOther.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnAddOther.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnAddOther.Appearance.Options.UseFont = True
        Me.BtnAddOther.ImageOptions.SvgImage = CType(resources.GetObject("BtnAddOther.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnAddOther.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnAddOther.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnDeleteLine
        '
        Me.BtnDeleteLine.Name = "BtnDeleteLine"
        Me.BtnDeleteLine.AccessibleName = "حذف السطر"
        Me.BtnDeleteLine.Text = "حذف السطر"
        Me.BtnDeleteLine.ToolTip = "حذف الدواء المحدد من الوصفة"
        Me.BtnDeleteLine.Size = New System.Drawing.Size(135, 41)
        Me.BtnDeleteLine.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnDeleteLine.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDeleteLine.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnDeleteLine.Appearance.Options.UseFont = True
        Me.BtnDeleteLine.ImageOptions.SvgImage = CType(resources.GetObject("BtnDeleteLine.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDeleteLine.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnDeleteLine.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnSave
        '
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.AccessibleName = "حفظ"
        Me.BtnSave.Text = "حفظ"
        Me.BtnSave.ToolTip = "حفظ الوصفة وتكوين جدول العلاج وطلب الصيدلية (F10)"
        Me.BtnSave.Size = New System.Drawing.Size(135, 41)
        Me.BtnSave.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnSave.Appearance.Options.UseFont = True
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'BtnPrint
        '
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.AccessibleName = "طباعة"
        Me.BtnPrint.Text = "طباعة"
        Me.BtnPrint.ToolTip = "طباعة الوصفة على الطابعة الافتراضية؛ الزر الأيمن للمعاينة (F12)"
        Me.BtnPrint.Size = New System.Drawing.Size(135, 41)
        Me.BtnPrint.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.BtnPrint.Appearance.Options.UseFont = True
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'btn_clear
        '
        Me.btn_clear.Name = "btn_clear"
        Me.btn_clear.AccessibleName = "مسح الوصفة"
        Me.btn_clear.Text = "مسح الوصفة"
        Me.btn_clear.ToolTip = "مسح كل أدوية هذه الوصفة"
        Me.btn_clear.Size = New System.Drawing.Size(135, 41)
        Me.btn_clear.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.btn_clear.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btn_clear.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.btn_clear.Appearance.Options.UseFont = True
        Me.btn_clear.ImageOptions.SvgImage = CType(resources.GetObject("btn_clear.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btn_clear.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        Me.btn_clear.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'flow added in visual (right-to-left) order
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnSave, Me.BtnDeleteLine, Me.BtnPrint, Me.BtnAddMedicines, Me.BtnAddOther, Me.btn_clear})
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 40
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        Me.StatusLabel.Text = ""
        '
        'FrmPrescription
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 640)
        Me.MinimumSize = New System.Drawing.Size(1010, 560)
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.Name = "FrmPrescription"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "المستشفى | الوصفة الطبية"
        '
        'Quick medicine bar
        '
        Me.QuickMedicinePanel = New DevExpress.XtraEditors.PanelControl()
        Me.QuickMedicineCaption = New DevExpress.XtraEditors.LabelControl()
        Me.QuickMedicineLookup = New DevExpress.XtraEditors.LookUpEdit()
        Me.QuickMedicineTip = New DevExpress.XtraEditors.LabelControl()
        Me.QuickMedicineWindow = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.QuickMedicinePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.QuickMedicineLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QuickMedicinePanel.SuspendLayout()
        '
        'QuickMedicinePanel
        '
        Me.QuickMedicinePanel.Name = "QuickMedicinePanel"
        Me.QuickMedicinePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.QuickMedicinePanel.Height = 42
        Me.QuickMedicinePanel.Padding = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.QuickMedicinePanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        '
        'QuickMedicineCaption
        '
        Me.QuickMedicineCaption.Name = "QuickMedicineCaption"
        Me.QuickMedicineCaption.Text = "إضافة دواء"
        Me.QuickMedicineCaption.Dock = System.Windows.Forms.DockStyle.Right
        Me.QuickMedicineCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.QuickMedicineCaption.Width = 96
        Me.QuickMedicineCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.QuickMedicineCaption.Appearance.Options.UseFont = True
        Me.QuickMedicineCaption.Appearance.Options.UseTextOptions = True
        Me.QuickMedicineCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickMedicineCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickMedicineTip
        '
        Me.QuickMedicineTip.Name = "QuickMedicineTip"
        Me.QuickMedicineTip.Text = "Enter للإضافة • Enter على الفراغ لنافذة الأدوية (Ctrl+Enter)"
        Me.QuickMedicineTip.Dock = System.Windows.Forms.DockStyle.Left
        Me.QuickMedicineTip.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.QuickMedicineTip.Width = 320
        Me.QuickMedicineTip.Appearance.Options.UseTextOptions = True
        Me.QuickMedicineTip.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickMedicineTip.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickMedicineLookup
        '
        Me.QuickMedicineLookup.Name = "QuickMedicineLookup"
        Me.QuickMedicineLookup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QuickMedicineLookup.TabStop = True
        '
        'QuickMedicineWindow
        '
        Me.QuickMedicineWindow.Name = "QuickMedicineWindow"
        Me.QuickMedicineWindow.Text = "نافذة الأدوية"
        Me.QuickMedicineWindow.ToolTip = "اختيار عدة أدوية من نافذة الأدوية (Insert أو Ctrl+Enter)"
        Me.QuickMedicineWindow.Dock = System.Windows.Forms.DockStyle.Left
        Me.QuickMedicineWindow.Width = 118
        Me.QuickMedicineWindow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.QuickMedicineWindow.ImageOptions.SvgImage = CType(resources.GetObject("QuickMedicineWindow.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.QuickMedicineWindow.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.QuickMedicineWindow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        '
        'QuickMedicinePanel
        '
        Me.QuickMedicinePanel.Controls.Add(Me.QuickMedicineLookup)
        Me.QuickMedicinePanel.Controls.Add(Me.QuickMedicineTip)
        Me.QuickMedicinePanel.Controls.Add(Me.QuickMedicineCaption)
        Me.QuickMedicinePanel.Controls.Add(Me.QuickMedicineWindow)

        CType(Me.QuickMedicineLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuickMedicinePanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QuickMedicinePanel.ResumeLayout(False)

        Me.Body.Controls.Add(Me.QuickMedicinePanel)
        Me.Body.Controls.SetChildIndex(Me.QuickMedicinePanel, 1)

        CType(Me.TextRepository, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartAtEdit.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartAtEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.QuantitySpin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DurationCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FrequencyCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RouteCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DoseCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.doc_note.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreatmentStart.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreatmentStart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DoctorText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PatientText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextTable.ResumeLayout(False)
        CType(Me.ContextGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextGroup.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.PrescriptionBar.ResumeLayout(False)
        CType(Me.PrescriptionListLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PrescriptionBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents ContextGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ContextTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PatientLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PatientText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DoctorLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DoctorText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StartLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreatmentStart As DevExpress.XtraEditors.DateEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents doc_note As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_LineNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_MedicationName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_Dose As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_Route As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_Frquency As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_Duration As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_Quantity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_LineStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_StartAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StartAtEdit As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents DoseCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents RouteCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents FrequencyCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents DurationCombo As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents QuantitySpin As DevExpress.XtraEditors.Repository.RepositoryItemSpinEdit
    Friend WithEvents TextRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnAddMedicines As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddOther As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteLine As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_clear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PrescriptionBar As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PrescriptionListLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PrescriptionListLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents BtnNewPrescription As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents QuickMedicinePanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents QuickMedicineCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickMedicineLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents QuickMedicineTip As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickMedicineWindow As DevExpress.XtraEditors.SimpleButton
End Class
