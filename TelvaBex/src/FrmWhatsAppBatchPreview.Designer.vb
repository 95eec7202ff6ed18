<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmWhatsAppBatchPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWhatsAppBatchPreview))
        Me.BatchPreviewLayout = New System.Windows.Forms.TableLayoutPanel()
        Me.BatchPreviewHeaderGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LblHeaderDescription = New DevExpress.XtraEditors.LabelControl()
        Me.BatchPreviewBodyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.BatchPreviewSplit = New DevExpress.XtraEditors.SplitContainerControl()
        Me.ContentTable = New System.Windows.Forms.TableLayoutPanel()
        Me.CounterTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblTotalCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblWaitingCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblInProgressCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblProviderAcceptedCaption = New DevExpress.XtraEditors.LabelControl()
        Me.LblNotCompletedCaption = New DevExpress.XtraEditors.LabelControl()
        Me.TxtTotalCount = New DevExpress.XtraEditors.TextEdit()
        Me.TxtWaitingCount = New DevExpress.XtraEditors.TextEdit()
        Me.TxtInProgressCount = New DevExpress.XtraEditors.TextEdit()
        Me.TxtProviderAcceptedCount = New DevExpress.XtraEditors.TextEdit()
        Me.TxtNotCompletedCount = New DevExpress.XtraEditors.TextEdit()
        Me.LblMessage = New DevExpress.XtraEditors.LabelControl()
        Me.MemoMessage = New DevExpress.XtraEditors.MemoEdit()
        Me.LblAttachment = New DevExpress.XtraEditors.LabelControl()
        Me.TxtAttachmentIdentity = New DevExpress.XtraEditors.TextEdit()
        Me.OptionsTable = New System.Windows.Forms.TableLayoutPanel()
        Me.LblValidateNumbers = New DevExpress.XtraEditors.LabelControl()
        Me.TxtValidateNumbers = New DevExpress.XtraEditors.TextEdit()
        Me.LblRetryDefiniteFailures = New DevExpress.XtraEditors.LabelControl()
        Me.TxtRetryDefiniteFailures = New DevExpress.XtraEditors.TextEdit()
        Me.LblDelayMin = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDelayMin = New DevExpress.XtraEditors.TextEdit()
        Me.LblDelayMax = New DevExpress.XtraEditors.LabelControl()
        Me.TxtDelayMax = New DevExpress.XtraEditors.TextEdit()
        Me.LblPauseEvery = New DevExpress.XtraEditors.LabelControl()
        Me.TxtPauseEvery = New DevExpress.XtraEditors.TextEdit()
        Me.LblPauseMin = New DevExpress.XtraEditors.LabelControl()
        Me.TxtPauseMin = New DevExpress.XtraEditors.TextEdit()
        Me.LblPauseMax = New DevExpress.XtraEditors.LabelControl()
        Me.TxtPauseMax = New DevExpress.XtraEditors.TextEdit()
        Me.RecipientsGrid = New DevExpress.XtraGrid.GridControl()
        Me.RecipientsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColRecipientName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColRecipientE164 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FooterPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnAccept = New DevExpress.XtraEditors.SimpleButton()
        Me.BatchPreviewLayout.SuspendLayout()
        CType(Me.BatchPreviewHeaderGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BatchPreviewHeaderGroup.SuspendLayout()
        CType(Me.BatchPreviewBodyGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BatchPreviewBodyGroup.SuspendLayout()
        CType(Me.BatchPreviewSplit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BatchPreviewSplit.Panel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BatchPreviewSplit.Panel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BatchPreviewSplit.SuspendLayout()
        Me.ContentTable.SuspendLayout()
        Me.CounterTable.SuspendLayout()
        CType(Me.TxtTotalCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtWaitingCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtInProgressCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtProviderAcceptedCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtNotCompletedCount.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MemoMessage.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtAttachmentIdentity.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsTable.SuspendLayout()
        CType(Me.TxtValidateNumbers.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtRetryDefiniteFailures.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDelayMin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtDelayMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPauseEvery.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPauseMin.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPauseMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RecipientsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RecipientsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FooterPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'BatchPreviewLayout
        '
        Me.BatchPreviewLayout.ColumnCount = 1
        Me.BatchPreviewLayout.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BatchPreviewLayout.Controls.Add(Me.BatchPreviewHeaderGroup, 0, 0)
        Me.BatchPreviewLayout.Controls.Add(Me.BatchPreviewBodyGroup, 0, 2)
        Me.BatchPreviewLayout.Controls.Add(Me.FooterPanel, 0, 4)
        Me.BatchPreviewLayout.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BatchPreviewLayout.Location = New System.Drawing.Point(0, 0)
        Me.BatchPreviewLayout.Name = "BatchPreviewLayout"
        Me.BatchPreviewLayout.Padding = New System.Windows.Forms.Padding(12)
        Me.BatchPreviewLayout.RowCount = 5
        Me.BatchPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48.0!))
        Me.BatchPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.BatchPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.BatchPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 8.0!))
        Me.BatchPreviewLayout.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 45.0!))
        Me.BatchPreviewLayout.Size = New System.Drawing.Size(880, 465)
        Me.BatchPreviewLayout.TabIndex = 0
        '
        'BatchPreviewHeaderGroup
        '
        Me.BatchPreviewHeaderGroup.Controls.Add(Me.LblHeaderDescription)
        Me.BatchPreviewHeaderGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BatchPreviewHeaderGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.BatchPreviewHeaderGroup.Name = "BatchPreviewHeaderGroup"
        Me.BatchPreviewHeaderGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.BatchPreviewHeaderGroup.AppearanceCaption.Options.UseFont = True
        Me.BatchPreviewHeaderGroup.TabIndex = 0
        Me.BatchPreviewHeaderGroup.Text = "مراجعة حملة واتساب"
        '
        'LblHeaderDescription
        '
        Me.LblHeaderDescription.Appearance.Options.UseTextOptions = True
        Me.LblHeaderDescription.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LblHeaderDescription.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblHeaderDescription.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblHeaderDescription.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblHeaderDescription.Name = "LblHeaderDescription"
        Me.LblHeaderDescription.Padding = New System.Windows.Forms.Padding(8, 0, 8, 0)
        Me.LblHeaderDescription.Text = "راجع الرسالة وخيارات الإرسال وقائمة المستلمين قبل اعتماد الحملة."
        '
        'BatchPreviewBodyGroup
        '
        Me.BatchPreviewBodyGroup.Controls.Add(Me.BatchPreviewSplit)
        Me.BatchPreviewBodyGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BatchPreviewBodyGroup.Margin = New System.Windows.Forms.Padding(0)
        Me.BatchPreviewBodyGroup.Name = "BatchPreviewBodyGroup"
        Me.BatchPreviewBodyGroup.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI Semibold", 10.0!)
        Me.BatchPreviewBodyGroup.AppearanceCaption.Options.UseFont = True
        Me.BatchPreviewBodyGroup.TabIndex = 1
        Me.BatchPreviewBodyGroup.Text = "ملخص الحملة والمستلمون"
        '
        'BatchPreviewSplit
        '
        Me.BatchPreviewSplit.Dock = System.Windows.Forms.DockStyle.Fill
        Me.BatchPreviewSplit.Horizontal = True
        Me.BatchPreviewSplit.Name = "BatchPreviewSplit"
        '
        'BatchPreviewSplit.Panel1
        '
        Me.BatchPreviewSplit.Panel1.Controls.Add(Me.ContentTable)
        '
        'BatchPreviewSplit.Panel2
        '
        Me.BatchPreviewSplit.Panel2.Controls.Add(Me.RecipientsGrid)
        Me.BatchPreviewSplit.SplitterPosition = 350
        Me.BatchPreviewSplit.TabIndex = 0
        '
        'ContentTable
        '
        Me.ContentTable.ColumnCount = 2
        Me.ContentTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.0!))
        Me.ContentTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 72.0!))
        Me.ContentTable.Controls.Add(Me.CounterTable, 0, 0)
        Me.ContentTable.Controls.Add(Me.LblMessage, 0, 1)
        Me.ContentTable.Controls.Add(Me.MemoMessage, 1, 1)
        Me.ContentTable.Controls.Add(Me.LblAttachment, 0, 2)
        Me.ContentTable.Controls.Add(Me.TxtAttachmentIdentity, 1, 2)
        Me.ContentTable.Controls.Add(Me.OptionsTable, 0, 3)
        Me.ContentTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentTable.Location = New System.Drawing.Point(0, 0)
        Me.ContentTable.Name = "ContentTable"
        Me.ContentTable.Padding = New System.Windows.Forms.Padding(8)
        Me.ContentTable.RowCount = 4
        Me.ContentTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 84.0!))
        Me.ContentTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 64.0!))
        Me.ContentTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.ContentTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.ContentTable.SetColumnSpan(Me.CounterTable, 2)
        Me.ContentTable.SetColumnSpan(Me.OptionsTable, 2)
        Me.ContentTable.Size = New System.Drawing.Size(350, 315)
        Me.ContentTable.TabIndex = 0
        Me.ContentTable.TabStop = False
        '
        'CounterTable
        '
        Me.CounterTable.ColumnCount = 4
        Me.CounterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.0!))
        Me.CounterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.CounterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 28.0!))
        Me.CounterTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 22.0!))
        Me.CounterTable.Controls.Add(Me.LblTotalCaption, 0, 0)
        Me.CounterTable.Controls.Add(Me.TxtTotalCount, 1, 0)
        Me.CounterTable.Controls.Add(Me.LblWaitingCaption, 2, 0)
        Me.CounterTable.Controls.Add(Me.TxtWaitingCount, 3, 0)
        Me.CounterTable.Controls.Add(Me.LblInProgressCaption, 0, 1)
        Me.CounterTable.Controls.Add(Me.TxtInProgressCount, 1, 1)
        Me.CounterTable.Controls.Add(Me.LblProviderAcceptedCaption, 2, 1)
        Me.CounterTable.Controls.Add(Me.TxtProviderAcceptedCount, 3, 1)
        Me.CounterTable.Controls.Add(Me.LblNotCompletedCaption, 0, 2)
        Me.CounterTable.Controls.Add(Me.TxtNotCompletedCount, 1, 2)
        Me.CounterTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CounterTable.Margin = New System.Windows.Forms.Padding(0)
        Me.CounterTable.Name = "CounterTable"
        Me.CounterTable.RowCount = 3
        Me.CounterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.34!))
        Me.CounterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.CounterTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33!))
        Me.CounterTable.TabIndex = 0
        Me.CounterTable.TabStop = False
        '
        'LblTotalCaption
        '
        Me.ConfigureCounter(Me.LblTotalCaption, Me.TxtTotalCount, "LblTotalCaption", "الإجمالي", "TxtTotalCount")
        '
        'LblWaitingCaption
        '
        Me.ConfigureCounter(Me.LblWaitingCaption, Me.TxtWaitingCount, "LblWaitingCaption", "قيد الانتظار", "TxtWaitingCount")
        '
        'LblInProgressCaption
        '
        Me.ConfigureCounter(Me.LblInProgressCaption, Me.TxtInProgressCount, "LblInProgressCaption", "قيد التنفيذ", "TxtInProgressCount")
        '
        'LblProviderAcceptedCaption
        '
        Me.ConfigureCounter(Me.LblProviderAcceptedCaption, Me.TxtProviderAcceptedCount, "LblProviderAcceptedCaption", "قبله المزود", "TxtProviderAcceptedCount")
        '
        'LblNotCompletedCaption
        '
        Me.ConfigureCounter(Me.LblNotCompletedCaption, Me.TxtNotCompletedCount, "LblNotCompletedCaption", "غير مكتملة", "TxtNotCompletedCount")
        '
        'LblMessage
        '
        Me.ConfigureLabel(Me.LblMessage, "LblMessage", "نص الرسالة :")
        '
        'MemoMessage
        '
        Me.MemoMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MemoMessage.Margin = New System.Windows.Forms.Padding(4)
        Me.MemoMessage.Name = "MemoMessage"
        Me.MemoMessage.Properties.Appearance.Options.UseTextOptions = True
        Me.MemoMessage.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.MemoMessage.Properties.ReadOnly = True
        Me.MemoMessage.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.MemoMessage.TabIndex = 0
        Me.MemoMessage.TabStop = False
        '
        'LblAttachment
        '
        Me.ConfigureLabel(Me.LblAttachment, "LblAttachment", "هوية المرفق :")
        '
        'TxtAttachmentIdentity
        '
        Me.ConfigureReadOnlyEditor(Me.TxtAttachmentIdentity, "TxtAttachmentIdentity", 1, DevExpress.Utils.HorzAlignment.Center)
        '
        'OptionsTable
        '
        Me.OptionsTable.ColumnCount = 4
        Me.OptionsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.0!))
        Me.OptionsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.OptionsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 32.0!))
        Me.OptionsTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 18.0!))
        Me.OptionsTable.Controls.Add(Me.LblValidateNumbers, 0, 0)
        Me.OptionsTable.Controls.Add(Me.TxtValidateNumbers, 1, 0)
        Me.OptionsTable.Controls.Add(Me.LblRetryDefiniteFailures, 2, 0)
        Me.OptionsTable.Controls.Add(Me.TxtRetryDefiniteFailures, 3, 0)
        Me.OptionsTable.Controls.Add(Me.LblDelayMin, 0, 1)
        Me.OptionsTable.Controls.Add(Me.TxtDelayMin, 1, 1)
        Me.OptionsTable.Controls.Add(Me.LblDelayMax, 2, 1)
        Me.OptionsTable.Controls.Add(Me.TxtDelayMax, 3, 1)
        Me.OptionsTable.Controls.Add(Me.LblPauseEvery, 0, 2)
        Me.OptionsTable.Controls.Add(Me.TxtPauseEvery, 1, 2)
        Me.OptionsTable.Controls.Add(Me.LblPauseMin, 2, 2)
        Me.OptionsTable.Controls.Add(Me.TxtPauseMin, 3, 2)
        Me.OptionsTable.Controls.Add(Me.LblPauseMax, 0, 3)
        Me.OptionsTable.Controls.Add(Me.TxtPauseMax, 1, 3)
        Me.OptionsTable.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OptionsTable.Margin = New System.Windows.Forms.Padding(0)
        Me.OptionsTable.Name = "OptionsTable"
        Me.OptionsTable.RowCount = 4
        Me.OptionsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.OptionsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.OptionsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.OptionsTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.OptionsTable.TabIndex = 2
        Me.OptionsTable.TabStop = False
        '
        'LblValidateNumbers
        '
        Me.ConfigureLabel(Me.LblValidateNumbers, "LblValidateNumbers", "التحقق من الأرقام :")
        '
        'TxtValidateNumbers
        '
        Me.ConfigureReadOnlyEditor(Me.TxtValidateNumbers, "TxtValidateNumbers", 2, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblRetryDefiniteFailures
        '
        Me.ConfigureLabel(Me.LblRetryDefiniteFailures, "LblRetryDefiniteFailures", "إعادة الفشل المؤكد :")
        '
        'TxtRetryDefiniteFailures
        '
        Me.ConfigureReadOnlyEditor(Me.TxtRetryDefiniteFailures, "TxtRetryDefiniteFailures", 3, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblDelayMin
        '
        Me.ConfigureLabel(Me.LblDelayMin, "LblDelayMin", "أقل تأخير (ث) :")
        '
        'TxtDelayMin
        '
        Me.ConfigureReadOnlyEditor(Me.TxtDelayMin, "TxtDelayMin", 4, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblDelayMax
        '
        Me.ConfigureLabel(Me.LblDelayMax, "LblDelayMax", "أعلى تأخير (ث) :")
        '
        'TxtDelayMax
        '
        Me.ConfigureReadOnlyEditor(Me.TxtDelayMax, "TxtDelayMax", 5, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblPauseEvery
        '
        Me.ConfigureLabel(Me.LblPauseEvery, "LblPauseEvery", "إيقاف بعد عدد :")
        '
        'TxtPauseEvery
        '
        Me.ConfigureReadOnlyEditor(Me.TxtPauseEvery, "TxtPauseEvery", 6, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblPauseMin
        '
        Me.ConfigureLabel(Me.LblPauseMin, "LblPauseMin", "أقل توقف (ث) :")
        '
        'TxtPauseMin
        '
        Me.ConfigureReadOnlyEditor(Me.TxtPauseMin, "TxtPauseMin", 7, DevExpress.Utils.HorzAlignment.Center)
        '
        'LblPauseMax
        '
        Me.ConfigureLabel(Me.LblPauseMax, "LblPauseMax", "أعلى توقف (ث) :")
        '
        'TxtPauseMax
        '
        Me.ConfigureReadOnlyEditor(Me.TxtPauseMax, "TxtPauseMax", 8, DevExpress.Utils.HorzAlignment.Center)
        '
        'RecipientsGrid
        '
        Me.RecipientsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RecipientsGrid.MainView = Me.RecipientsView
        Me.RecipientsGrid.Margin = New System.Windows.Forms.Padding(4)
        Me.RecipientsGrid.Name = "RecipientsGrid"
        Me.RecipientsGrid.Size = New System.Drawing.Size(908, 211)
        Me.RecipientsGrid.TabIndex = 9
        Me.RecipientsGrid.TabStop = False
        Me.RecipientsGrid.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.RecipientsView})
        '
        'RecipientsView
        '
        Me.RecipientsView.Appearance.HeaderPanel.Options.UseTextOptions = True
        Me.RecipientsView.Appearance.HeaderPanel.Font = New System.Drawing.Font("Segoe UI Semibold", 9.5!)
        Me.RecipientsView.Appearance.HeaderPanel.Options.UseFont = True
        Me.RecipientsView.Appearance.HeaderPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RecipientsView.Appearance.HeaderPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecipientsView.Appearance.FooterPanel.Options.UseTextOptions = True
        Me.RecipientsView.Appearance.FooterPanel.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RecipientsView.Appearance.FooterPanel.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecipientsView.Appearance.GroupFooter.Options.UseTextOptions = True
        Me.RecipientsView.Appearance.GroupFooter.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RecipientsView.Appearance.GroupFooter.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecipientsView.Appearance.GroupRow.Options.UseTextOptions = True
        Me.RecipientsView.Appearance.GroupRow.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RecipientsView.Appearance.GroupRow.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecipientsView.Appearance.Row.Options.UseTextOptions = True
        Me.RecipientsView.Appearance.Row.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.RecipientsView.Appearance.Row.Options.UseFont = True
        Me.RecipientsView.Appearance.Row.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.RecipientsView.Appearance.Row.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.RecipientsView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.ColRecipientName, Me.ColRecipientE164})
        Me.RecipientsView.FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.RowFocus
        Me.RecipientsView.GridControl = Me.RecipientsGrid
        Me.RecipientsView.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        Me.RecipientsView.Name = "RecipientsView"
        Me.RecipientsView.OptionsBehavior.Editable = False
        Me.RecipientsView.OptionsBehavior.ReadOnly = True
        Me.RecipientsView.OptionsSelection.EnableAppearanceFocusedCell = False
        Me.RecipientsView.OptionsView.ColumnAutoWidth = True
        Me.RecipientsView.OptionsView.RowAutoHeight = True
        Me.RecipientsView.RowHeight = 30
        Me.RecipientsView.ColumnPanelRowHeight = 32
        Me.RecipientsView.OptionsView.ShowGroupPanel = False
        Me.RecipientsView.OptionsView.ShowIndicator = False
        '
        'ColRecipientName
        '
        Me.ColRecipientName.AppearanceCell.Options.UseTextOptions = True
        Me.ColRecipientName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColRecipientName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColRecipientName.AppearanceHeader.Options.UseTextOptions = True
        Me.ColRecipientName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColRecipientName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColRecipientName.Caption = "اسم المستلم"
        Me.ColRecipientName.FieldName = "Name"
        Me.ColRecipientName.Name = "ColRecipientName"
        Me.ColRecipientName.MinWidth = 200
        Me.ColRecipientName.OptionsColumn.AllowEdit = False
        Me.ColRecipientName.OptionsColumn.ReadOnly = True
        Me.ColRecipientName.OptionsColumn.ShowInCustomizationForm = False
        Me.ColRecipientName.Visible = True
        Me.ColRecipientName.VisibleIndex = 0
        Me.ColRecipientName.Width = 320
        '
        'ColRecipientE164
        '
        Me.ColRecipientE164.AppearanceCell.Options.UseTextOptions = True
        Me.ColRecipientE164.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColRecipientE164.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColRecipientE164.AppearanceHeader.Options.UseTextOptions = True
        Me.ColRecipientE164.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ColRecipientE164.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ColRecipientE164.Caption = "رقم واتساب"
        Me.ColRecipientE164.FieldName = "E164"
        Me.ColRecipientE164.Name = "ColRecipientE164"
        Me.ColRecipientE164.MinWidth = 140
        Me.ColRecipientE164.OptionsColumn.AllowEdit = False
        Me.ColRecipientE164.OptionsColumn.ReadOnly = True
        Me.ColRecipientE164.OptionsColumn.ShowInCustomizationForm = False
        Me.ColRecipientE164.Visible = True
        Me.ColRecipientE164.VisibleIndex = 1
        Me.ColRecipientE164.Width = 180
        '
        'FooterPanel
        '
        Me.FooterPanel.Controls.Add(Me.BtnAccept)
        Me.FooterPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FooterPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.FooterPanel.Location = New System.Drawing.Point(12, 408)
        Me.FooterPanel.Name = "FooterPanel"
        Me.FooterPanel.Size = New System.Drawing.Size(856, 45)
        Me.FooterPanel.TabIndex = 1
        Me.FooterPanel.TabStop = False
        '
        'BtnAccept
        '
        Me.ConfigureCommand(Me.BtnAccept, resources, "BtnAccept.ImageOptions.SvgImage", "اعتماد المعاينة", 0)
        Me.BtnAccept.DialogResult = System.Windows.Forms.DialogResult.OK
        '
        'FrmWhatsAppBatchPreview
        '
        Me.AcceptButton = Me.BtnAccept
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(880, 465)
        Me.Controls.Add(Me.BatchPreviewLayout)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.IconOptions.Image = My.Resources.Resources.OS_png
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 440)
        Me.Name = "FrmWhatsAppBatchPreview"
        Me.KeyPreview = True
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "معاينة دفعة واتساب"
        Me.BatchPreviewLayout.ResumeLayout(False)
        CType(Me.BatchPreviewHeaderGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BatchPreviewHeaderGroup.ResumeLayout(False)
        CType(Me.BatchPreviewBodyGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BatchPreviewBodyGroup.ResumeLayout(False)
        CType(Me.BatchPreviewSplit.Panel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BatchPreviewSplit.Panel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BatchPreviewSplit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BatchPreviewSplit.ResumeLayout(False)
        Me.ContentTable.ResumeLayout(False)
        Me.CounterTable.ResumeLayout(False)
        CType(Me.TxtTotalCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtWaitingCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtInProgressCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtProviderAcceptedCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtNotCompletedCount.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MemoMessage.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtAttachmentIdentity.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsTable.ResumeLayout(False)
        CType(Me.TxtValidateNumbers.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtRetryDefiniteFailures.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDelayMin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtDelayMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPauseEvery.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPauseMin.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPauseMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RecipientsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RecipientsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FooterPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

        Me.TxtTotalCount.TabStop = False
        Me.TxtWaitingCount.TabStop = False
        Me.TxtInProgressCount.TabStop = False
        Me.TxtProviderAcceptedCount.TabStop = False
        Me.TxtNotCompletedCount.TabStop = False
        Me.MemoMessage.TabStop = False
        Me.TxtAttachmentIdentity.TabStop = False
        Me.TxtValidateNumbers.TabStop = False
        Me.TxtRetryDefiniteFailures.TabStop = False
        Me.TxtDelayMin.TabStop = False
        Me.TxtDelayMax.TabStop = False
        Me.TxtPauseEvery.TabStop = False
        Me.TxtPauseMin.TabStop = False
        Me.TxtPauseMax.TabStop = False
    End Sub

    Friend WithEvents BatchPreviewLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BatchPreviewHeaderGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblHeaderDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BatchPreviewBodyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BatchPreviewSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents ContentTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CounterTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblTotalCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblWaitingCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblInProgressCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblProviderAcceptedCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblNotCompletedCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtTotalCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtWaitingCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtInProgressCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtProviderAcceptedCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtNotCompletedCount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblMessage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MemoMessage As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LblAttachment As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtAttachmentIdentity As DevExpress.XtraEditors.TextEdit
    Friend WithEvents OptionsTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblValidateNumbers As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtValidateNumbers As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblRetryDefiniteFailures As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtRetryDefiniteFailures As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblDelayMin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtDelayMin As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblDelayMax As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtDelayMax As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPauseEvery As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtPauseEvery As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPauseMin As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtPauseMin As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblPauseMax As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtPauseMax As DevExpress.XtraEditors.TextEdit
    Friend WithEvents RecipientsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents RecipientsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColRecipientName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRecipientE164 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FooterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnAccept As DevExpress.XtraEditors.SimpleButton
End Class
