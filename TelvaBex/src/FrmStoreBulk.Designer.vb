<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStoreBulk
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim commandsResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreBulk))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.FilterGroup = New DevExpress.XtraEditors.GroupControl()
        Me.FilterFields = New System.Windows.Forms.TableLayoutPanel()
        Me.FilterEdit = New DevExpress.XtraEditors.TextEdit()
        Me.VisibilityChoice = New TelvaBex.SilaStoreChoice()
        Me.ApplyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ApplyFields = New System.Windows.Forms.TableLayoutPanel()
        Me.GuestChoice = New TelvaBex.SilaStorePriceChoice(True)
        Me.MemberChoice = New TelvaBex.SilaStorePriceChoice(True)
        Me.ThresholdEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.PublishedToggle = New DevExpress.XtraEditors.ToggleSwitch()
        Me.ItemsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ItemsGrid = New DevExpress.XtraGrid.GridControl()
        Me.ItemsView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPublished = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColGuestPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColMemberPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColThreshold = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSyncFailed = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.ApplyButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.ItemsGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ItemsView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ThresholdEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | إدارة الأصناف")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "حدد الأصناف في الجدول، ثم «تطبيق على المحدد»: النشر والأسعار وحد النفاد دفعة واحدة.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'FilterGroup
        '
        Dim filterRows As Integer() = New Integer() {34}
        SilaStoreChrome.ConfigureGroup(Me.FilterGroup, "FilterGroup", "عرض الأصناف", filterRows)
        '
        'FilterFields
        '
        SilaStoreChrome.ConfigurePairs(Me.FilterFields, "FilterFields", 2, 120, filterRows)
        '
        'FilterEdit
        '
        SilaStoreChrome.ConfigureText(Me.FilterEdit, "FilterEdit", "اكتب جزءًا من اسم الصنف", False, False)
        SilaStoreChrome.PlaceField(Me.FilterFields, "بحث بالاسم :", Me.FilterEdit, 0, 0, 1)
        '
        'VisibilityChoice
        '
        Me.VisibilityChoice.Name = "VisibilityChoice"
        Me.VisibilityChoice.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("كل الأصناف", 0, 6), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("المنشورة", 1, 6), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("غير المنشورة", 2, 1), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("المتعثرة في الإرسال", 3, 0)})
        Me.VisibilityChoice.SelectedIndex = 0
        SilaStoreChrome.PlaceField(Me.FilterFields, "حالة النشر :", Me.VisibilityChoice, 1, 0, 1)
        Me.FilterGroup.Controls.Add(Me.FilterFields)
        '
        'ApplyGroup
        '
        Dim applyRows As Integer() = New Integer() {34, 34}
        SilaStoreChrome.ConfigureGroup(Me.ApplyGroup, "ApplyGroup", "ما يُطبق على الأصناف المحددة", applyRows)
        '
        'ApplyFields
        '
        SilaStoreChrome.ConfigurePairs(Me.ApplyFields, "ApplyFields", 2, 120, applyRows)
        '
        'GuestChoice
        '
        Me.GuestChoice.Name = "GuestChoice"
        SilaStoreChrome.PlaceField(Me.ApplyFields, "سعر الضيف :", Me.GuestChoice, 0, 0, 1)
        '
        'MemberChoice
        '
        Me.MemberChoice.Name = "MemberChoice"
        SilaStoreChrome.PlaceField(Me.ApplyFields, "سعر المسجل :", Me.MemberChoice, 1, 0, 1)
        '
        'ThresholdEdit
        '
        Me.ThresholdEdit.Name = "ThresholdEdit"
        Me.ThresholdEdit.Properties.MinValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ThresholdEdit.Properties.MaxValue = New Decimal(New Integer() {1000000000, 0, 0, 0})
        Me.ThresholdEdit.Properties.EditMask = "0.###"
        Me.ThresholdEdit.Properties.Buttons.Clear()
        Me.ThresholdEdit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.ThresholdEdit.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ThresholdEdit.Properties.Appearance.Options.UseTextOptions = True
        SilaStoreChrome.PlaceField(Me.ApplyFields, "حد المتجر :", Me.ThresholdEdit, 0, 1, 1)
        '
        'PublishedToggle
        '
        SilaStoreChrome.PlaceToggle(Me.ApplyFields, Me.PublishedToggle, "PublishedToggle", "عرض الأصناف المحددة في المتجر", 1, 1)
        Me.PublishedToggle.IsOn = True
        Me.ApplyGroup.Controls.Add(Me.ApplyFields)
        '
        'ItemsGroup
        '
        SilaStoreChrome.ConfigureGroup(Me.ItemsGroup, "ItemsGroup", "الأصناف", Nothing)
        '
        'ItemsGrid
        '
        SilaStoreChrome.ConfigureGrid(Me.ItemsGrid, Me.ItemsView, "ItemsGrid", "ItemsView", "")
        '
        'ItemsView
        '
        Me.ItemsView.OptionsSelection.MultiSelect = True
        Me.ItemsView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColItemID, "ColItemID", "ItemID", "رقم الصنف", 80, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColItemName, "ColItemName", "ItemName", "الصنف", 260, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColPublished, "ColPublished", "Published", "منشور", 80, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColGuestPrice, "ColGuestPrice", "GuestPrice", "سعر الضيف", 120, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColMemberPrice, "ColMemberPrice", "MemberPrice", "سعر المسجل", 120, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColThreshold, "ColThreshold", "Threshold", "حد المتجر", 90, True)
        SilaStoreChrome.AddColumn(Me.ItemsView, Me.ColSyncFailed, "ColSyncFailed", "SyncFailed", "تعثر الإرسال", 100, True)
        Me.ColThreshold.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.ColThreshold.DisplayFormat.FormatString = "0.###"
        Me.ItemsGroup.Controls.Add(Me.ItemsGrid)
        Me.Body.Controls.Add(Me.ItemsGroup)
        Me.Body.Controls.Add(Me.ApplyGroup)
        Me.Body.Controls.Add(Me.FilterGroup)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'Commands
        '
        SilaStoreChrome.ConfigureCommand(Me.ApplyButton, "ApplyButton", "تطبيق على المحدد", "تطبيق النشر والأسعار وحد المتجر على الأصناف المحددة", "ApplySvg", commandsResources, 140)
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.ApplyButton}, New System.Windows.Forms.Control() {})
        '
        'FrmStoreBulk
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreBulk", "المتجر الإلكتروني | إدارة الأصناف", New System.Drawing.Size(980, 640), New System.Drawing.Size(860, 540))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        CType(Me.ThresholdEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ItemsGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents FilterGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FilterFields As Windows.Forms.TableLayoutPanel
    Friend WithEvents FilterEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents VisibilityChoice As SilaStoreChoice
    Friend WithEvents ApplyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ApplyFields As Windows.Forms.TableLayoutPanel
    Friend WithEvents GuestChoice As SilaStorePriceChoice
    Friend WithEvents MemberChoice As SilaStorePriceChoice
    Friend WithEvents ThresholdEdit As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents PublishedToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ItemsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ItemsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPublished As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColGuestPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColMemberPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColThreshold As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSyncFailed As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As Windows.Forms.TableLayoutPanel
    Friend WithEvents ApplyButton As DevExpress.XtraEditors.SimpleButton
End Class
