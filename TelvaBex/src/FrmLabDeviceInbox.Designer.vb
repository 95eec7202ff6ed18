<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabDeviceInbox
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabDeviceInbox))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.TableLayoutPanel()
        Me.MessagesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.MessagesGrid = New DevExpress.XtraGrid.GridControl()
        Me.MessagesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ValuesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ValuesGrid = New DevExpress.XtraGrid.GridControl()
        Me.ValuesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnLinkHere = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnLinkOther = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnIgnoreValue = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnIgnoreMessage = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnReprocess = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnMapCode = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOpenResults = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnRefresh = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.MessagesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MessagesGroup.SuspendLayout()
        CType(Me.MessagesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MessagesView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValuesGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ValuesGroup.SuspendLayout()
        CType(Me.ValuesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ValuesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "وارد أجهزة التحاليل")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel",
            "قيم وصلت من الجهاز ولم تصل إلى المريض بعد: اربطها بالعينة الصحيحة أو تجاهلها بسبب، ثم افتح النتائج واحفظها كالمعتاد.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        Me.Body.ColumnCount = 1
        Me.Body.RowCount = 2
        Me.Body.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.Body.Controls.Add(Me.MessagesGroup, 0, 0)
        Me.Body.Controls.Add(Me.ValuesGroup, 0, 1)
        '
        'MessagesGroup
        '
        SilaLabChrome.ConfigureGroup(Me.MessagesGroup, "MessagesGroup", "رسائل لم تصل إلى المريض")
        Me.MessagesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MessagesGroup.Controls.Add(Me.MessagesGrid)
        '
        'MessagesGrid
        '
        SilaLabChrome.ConfigureGrid(Me.MessagesGrid, Me.MessagesView, "MessagesGrid", "MessagesView", True)
        Dim receivedColumn As DevExpress.XtraGrid.Columns.GridColumn = SilaLabChrome.AddColumn(Me.MessagesView, "ReceivedAt", "وصلت", 125, 110, True)
        receivedColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        receivedColumn.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        SilaLabChrome.AddColumn(Me.MessagesView, "InstrumentName", "الجهاز", 120, 100, True)
        SilaLabChrome.AddColumn(Me.MessagesView, "SampleID", "ما كتبه مشغّل الجهاز", 150, 120, True)
        SilaLabChrome.AddColumn(Me.MessagesView, "PatientText", "العينة والمريض", 220, 150, True)
        SilaLabChrome.AddColumn(Me.MessagesView, "AttentionCount", "تحتاج تدخلًا", 85, 75, True)
        SilaLabChrome.AddColumn(Me.MessagesView, "Preview", "معاينة", 300, 160, True)
        '
        'ValuesGroup
        '
        SilaLabChrome.ConfigureGroup(Me.ValuesGroup, "ValuesGroup", "قيم تحتاج تدخلًا")
        Me.ValuesGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ValuesGroup.Controls.Add(Me.ValuesGrid)
        '
        'ValuesGrid
        '
        SilaLabChrome.ConfigureGrid(Me.ValuesGrid, Me.ValuesView, "ValuesGrid", "ValuesView", True)
        SilaLabChrome.ConfigureFind(Me.ValuesView,
            "ابحث بالتحليل أو كود الجهاز أو السبب...", "TestName;FieldLabel;DeviceCode;DeviceName;StatusReason")
        Me.ValuesView.OptionsView.RowAutoHeight = True
        SilaLabChrome.AddColumn(Me.ValuesView, "TestName", "التحليل", 150, 110, True)
        SilaLabChrome.AddColumn(Me.ValuesView, "DeviceText", "على الجهاز", 150, 110, True)
        SilaLabChrome.AddColumn(Me.ValuesView, "ValueWithUnit", "القيمة", 120, 95, True)
        SilaLabChrome.AddColumn(Me.ValuesView, "FieldLabel", "الحقل في سيلا", 140, 100, True)
        SilaLabChrome.AddColumn(Me.ValuesView, "Status", "الحالة", 105, 95, True)
        Dim reasonColumn As DevExpress.XtraGrid.Columns.GridColumn = SilaLabChrome.AddColumn(Me.ValuesView, "StatusReason", "السبب", 380, 200, True)
        reasonColumn.ColumnEdit = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.ValuesGrid.RepositoryItems.Add(reasonColumn.ColumnEdit)
        Dim valueReceivedColumn As DevExpress.XtraGrid.Columns.GridColumn = SilaLabChrome.AddColumn(Me.ValuesView, "ReceivedAt", "وصلت", 115, 105, True)
        valueReceivedColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        valueReceivedColumn.DisplayFormat.FormatString = "MM-dd HH:mm"
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(Me.BtnLinkHere, "BtnLinkHere", "ربط بهذا الطلب",
            "ربط رسالة القيمة المحددة بأنبوب من هذا الطلب", "LinkSvg", resources, 132)
        SilaLabChrome.ConfigureCommand(Me.BtnLinkOther, "BtnLinkOther", "ربط بعينة",
            "ربط الرسالة بعينة أخرى: امسح الباركود أو اختر الأنبوب من أنابيب القسم", "TubesSvg", resources, 110)
        SilaLabChrome.ConfigureCommand(Me.BtnIgnoreValue, "BtnIgnoreValue", "تجاهل القيمة",
            "تجاهل هذه القيمة وحدها بسبب؛ بقية قيم الرسالة لا تتغير", "IgnoreValueSvg", resources, 120)
        SilaLabChrome.ConfigureCommand(Me.BtnIgnoreMessage, "BtnIgnoreMessage", "تجاهل الرسالة",
            "تجاهل كل قيم الرسالة المحددة بسبب؛ يبقى نصها الخام محفوظًا", "IgnoreSvg", resources, 122)
        SilaLabChrome.ConfigureCommand(Me.BtnReprocess, "BtnReprocess", "إعادة معالجة",
            "إعادة معالجة الرسالة المحددة بالربط الحالي وعلى أنبوبها", "ReprocessSvg", resources, 122)
        SilaLabChrome.ConfigureCommand(Me.BtnMapCode, "BtnMapCode", "ربط الكود",
            "ربط كود الجهاز بحقل التحليل في سيلا (لمسؤول إعداد المختبر)", "TabCodesSvg", resources, 104)
        SilaLabChrome.ConfigureCommand(Me.BtnOpenResults, "BtnOpenResults", "فتح النتائج",
            "فتح نتائج الطلب الذي وصلت له القيمة لمراجعتها وحفظها", "ResultsSvg", resources, 114)
        SilaLabChrome.ConfigureCommand(Me.BtnRefresh, "BtnRefresh", "تحديث", "تحديث الوارد (F5)", "RefreshSvg", resources, 92)
        Dim commandButtons As DevExpress.XtraEditors.SimpleButton() = {Me.BtnLinkHere, Me.BtnLinkOther, Me.BtnIgnoreValue, Me.BtnIgnoreMessage,
                                                                       Me.BtnReprocess, Me.BtnMapCode, Me.BtnOpenResults, Me.BtnRefresh}
        For Each commandButton As System.Windows.Forms.Control In commandButtons
            commandButton.Tag = commandButton.Width
        Next
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnLinkHere, Me.BtnLinkOther, Me.BtnIgnoreValue,
                                                                          Me.BtnIgnoreMessage, Me.BtnReprocess, Me.BtnMapCode,
                                                                          Me.BtnOpenResults, Me.BtnRefresh})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'FrmLabDeviceInbox
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabDeviceInbox", "المختبر | وارد أجهزة التحاليل", New System.Drawing.Size(1180, 640), New System.Drawing.Size(960, 520))
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.MessagesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MessagesGroup.ResumeLayout(False)
        CType(Me.MessagesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MessagesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValuesGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ValuesGroup.ResumeLayout(False)
        CType(Me.ValuesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ValuesView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents MessagesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MessagesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents MessagesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ValuesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ValuesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ValuesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnLinkHere As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLinkOther As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnIgnoreValue As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnIgnoreMessage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReprocess As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMapCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenResults As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
