<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStorePolicies
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStorePolicies))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.PolicyGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PolicyFields = New System.Windows.Forms.TableLayoutPanel()
        Me.KindChoice = New SilaStoreChoice()
        Me.SelectorCell = New System.Windows.Forms.Panel()
        Me.PolicyAccount = New VelratoStoreLookup()
        Me.GroupChoice = New SilaStoreChoice()
        Me.PriceChoice = New SilaStorePriceChoice(True)
        Me.RecordsGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PoliciesGrid = New DevExpress.XtraGrid.GridControl()
        Me.PoliciesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColPolicyKind = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPolicyName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPriceMode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CustomerGroup = New DevExpress.XtraEditors.GroupControl()
        Me.CustomerFields = New System.Windows.Forms.TableLayoutPanel()
        Me.ExternalEdit = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerAccount = New VelratoStoreLookup()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.LinkButton = New DevExpress.XtraEditors.SimpleButton()
        Me.UnlinkButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.PoliciesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PoliciesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | أسعار المجموعات والحسابات")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "سعر خاص لحساب عميل أو لمجموعة عملاء، وربط مستخدم المتجر بحساب العميل في سيلا.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'PolicyGroup
        '
        Dim policyRows As Integer() = New Integer() {34}
        SilaStoreChrome.ConfigureGroup(Me.PolicyGroup, "PolicyGroup", "السعر الخاص بالحساب أو مجموعة العملاء", policyRows)
        '
        'PolicyFields
        '
        SilaStoreChrome.ConfigurePairs(Me.PolicyFields, "PolicyFields", 3, 120, policyRows)
        '
        'KindChoice
        '
        Me.KindChoice.Name = "KindChoice"
        Me.KindChoice.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.ImageComboBoxItem() {New DevExpress.XtraEditors.Controls.ImageComboBoxItem("حساب عميل", "account", 3), New DevExpress.XtraEditors.Controls.ImageComboBoxItem("مجموعة عملاء", "group", 3)})
        Me.KindChoice.SelectedIndex = 0
        SilaStoreChrome.PlaceField(Me.PolicyFields, "نوع السياسة :", Me.KindChoice, 0, 0, 1)
        '
        'SelectorCell
        '
        Me.SelectorCell.Name = "SelectorCell"
        '
        'PolicyAccount
        '
        Me.PolicyAccount.Name = "PolicyAccount"
        Me.PolicyAccount.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PolicyAccount.Margin = New System.Windows.Forms.Padding(0)
        '
        'GroupChoice
        '
        Me.GroupChoice.Name = "GroupChoice"
        Me.GroupChoice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupChoice.Visible = False
        Me.SelectorCell.Controls.Add(Me.PolicyAccount)
        Me.SelectorCell.Controls.Add(Me.GroupChoice)
        SilaStoreChrome.PlaceField(Me.PolicyFields, "الحساب أو المجموعة :", Me.SelectorCell, 1, 0, 1)
        '
        'PriceChoice
        '
        Me.PriceChoice.Name = "PriceChoice"
        SilaStoreChrome.PlaceField(Me.PolicyFields, "السعر :", Me.PriceChoice, 2, 0, 1)
        '
        'PolicyGroup.Controls
        '
        Me.PolicyGroup.Controls.Add(Me.PolicyFields)
        '
        'RecordsGroup
        '
        SilaStoreChrome.ConfigureGroup(Me.RecordsGroup, "RecordsGroup", "السياسات المحفوظة (اختر سطرًا لتعديله)", Nothing)
        '
        'PoliciesGrid
        '
        SilaStoreChrome.ConfigureGrid(Me.PoliciesGrid, Me.PoliciesView, "PoliciesGrid", "PoliciesView", "ابحث باسم الحساب أو المجموعة")
        '
        'PoliciesView
        '
        SilaStoreChrome.AddColumn(Me.PoliciesView, Me.ColPolicyKind, "ColPolicyKind", "PolicyKind", "نوع السياسة", 140, True)
        SilaStoreChrome.AddColumn(Me.PoliciesView, Me.ColPolicyName, "ColPolicyName", "PolicyName", "الحساب / المجموعة", 320, True)
        SilaStoreChrome.AddColumn(Me.PoliciesView, Me.ColPriceMode, "ColPriceMode", "PriceMode", "السعر", 150, True)
        '
        'RecordsGroup.Controls
        '
        Me.RecordsGroup.Controls.Add(Me.PoliciesGrid)
        '
        'CustomerGroup
        '
        Dim customerRows As Integer() = New Integer() {34}
        SilaStoreChrome.ConfigureGroup(Me.CustomerGroup, "CustomerGroup", "ربط مستخدم المتجر بحساب العميل في سيلا", customerRows)
        Me.CustomerGroup.Dock = System.Windows.Forms.DockStyle.Bottom
        '
        'CustomerFields
        '
        SilaStoreChrome.ConfigurePairs(Me.CustomerFields, "CustomerFields", 2, 150, customerRows)
        '
        'ExternalEdit
        '
        SilaStoreChrome.ConfigureText(Me.ExternalEdit, "ExternalEdit", "المعرف كما يظهر في لوحة المتجر", True, False)
        SilaStoreChrome.PlaceField(Me.CustomerFields, "معرف مستخدم المتجر :", Me.ExternalEdit, 0, 0, 1)
        '
        'CustomerAccount
        '
        Me.CustomerAccount.Name = "CustomerAccount"
        SilaStoreChrome.PlaceField(Me.CustomerFields, "حساب العميل :", Me.CustomerAccount, 1, 0, 1)
        '
        'CustomerGroup.Controls
        '
        Me.CustomerGroup.Controls.Add(Me.CustomerFields)
        '
        'Body.Controls
        '
        Me.Body.Controls.Add(Me.RecordsGroup)
        Me.Body.Controls.Add(Me.CustomerGroup)
        Me.Body.Controls.Add(Me.PolicyGroup)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'SaveButton
        '
        SilaStoreChrome.ConfigureCommand(Me.SaveButton, "SaveButton", "حفظ السعر", "حفظ سعر الحساب أو المجموعة؛ «افتراضي المتجر» يحذف السعر الخاص", "SaveSvg", resources, 124)
        '
        'LinkButton
        '
        SilaStoreChrome.ConfigureCommand(Me.LinkButton, "LinkButton", "ربط المستخدم", "ربط معرف مستخدم المتجر بحساب العميل المختار", "LinkSvg", resources, 124)
        '
        'UnlinkButton
        '
        SilaStoreChrome.ConfigureCommand(Me.UnlinkButton, "UnlinkButton", "إلغاء الربط", "إيقاف ربط معرف مستخدم المتجر بهذا الحساب", "UnlinkSvg", resources, 124)
        '
        'Commands
        '
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.SaveButton, Me.LinkButton, Me.UnlinkButton}, New System.Windows.Forms.Control() {})
        '
        'FrmStorePolicies
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStorePolicies", "المتجر الإلكتروني | أسعار المجموعات والحسابات", New System.Drawing.Size(980, 620), New System.Drawing.Size(900, 520))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        CType(Me.PoliciesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PoliciesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents PolicyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PolicyFields As TableLayoutPanel
    Friend WithEvents KindChoice As SilaStoreChoice
    Friend WithEvents SelectorCell As Panel
    Friend WithEvents PolicyAccount As VelratoStoreLookup
    Friend WithEvents GroupChoice As SilaStoreChoice
    Friend WithEvents PriceChoice As SilaStorePriceChoice
    Friend WithEvents RecordsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PoliciesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents PoliciesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColPolicyKind As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPolicyName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPriceMode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CustomerGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CustomerFields As TableLayoutPanel
    Friend WithEvents ExternalEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerAccount As VelratoStoreLookup
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LinkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UnlinkButton As DevExpress.XtraEditors.SimpleButton
End Class
