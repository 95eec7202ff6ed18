<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStoreAccountPrice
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreAccountPrice))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.PriceGroup = New DevExpress.XtraEditors.GroupControl()
        Me.PriceFields = New System.Windows.Forms.TableLayoutPanel()
        Me.AccountValue = New DevExpress.XtraEditors.TextEdit()
        Me.CurrencyValue = New DevExpress.XtraEditors.TextEdit()
        Me.PriceChoice = New TelvaBex.SilaStorePriceChoice(True)
        Me.SourceValue = New DevExpress.XtraEditors.LabelControl()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.SaveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | سعر العميل في المتجر")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "«افتراضي» يتبع مجموعة العميل، ثم سعر المسجل في الصنف، ثم افتراضي المتجر.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'PriceGroup
        '
        Dim rows As Integer() = New Integer() {34, 34, 34, 34}
        SilaStoreChrome.ConfigureGroup(Me.PriceGroup, "PriceGroup", "سعر هذا الحساب في المتجر", rows)
        '
        'PriceFields
        '
        SilaStoreChrome.ConfigurePairs(Me.PriceFields, "PriceFields", 1, 120, rows)
        '
        'AccountValue
        '
        SilaStoreChrome.ConfigureText(Me.AccountValue, "AccountValue", "", False, True)
        SilaStoreChrome.PlaceField(Me.PriceFields, "العميل :", Me.AccountValue, 0, 0, 1)
        '
        'CurrencyValue
        '
        SilaStoreChrome.ConfigureText(Me.CurrencyValue, "CurrencyValue", "", False, True)
        SilaStoreChrome.PlaceField(Me.PriceFields, "عملة الحساب :", Me.CurrencyValue, 0, 1, 1)
        '
        'PriceChoice
        '
        Me.PriceChoice.Name = "PriceChoice"
        Me.PriceChoice.Properties.Items(0).Description = "افتراضي الحساب / المجموعة"
        SilaStoreChrome.PlaceField(Me.PriceFields, "سعر المتجر :", Me.PriceChoice, 0, 2, 1)
        '
        'SourceValue
        '
        SilaStoreChrome.ConfigureValue(Me.SourceValue, "SourceValue")
        SilaStoreChrome.PlaceField(Me.PriceFields, "مصدر السعر :", Me.SourceValue, 0, 3, 1)
        Me.PriceGroup.Controls.Add(Me.PriceFields)
        Me.Body.Controls.Add(Me.PriceGroup)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'Commands
        '
        SilaStoreChrome.ConfigureCommand(Me.SaveButton, "SaveButton", "حفظ السعر", "حفظ سعر هذا الحساب في المتجر", "SaveSvg", resources, 112)
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.SaveButton}, New System.Windows.Forms.Control() {})
        '
        'FrmStoreAccountPrice
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreAccountPrice", "المتجر الإلكتروني | سعر العميل في المتجر", New System.Drawing.Size(600, 330), New System.Drawing.Size(560, 330))
        Me.MaximizeBox = False
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents PriceGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PriceFields As TableLayoutPanel
    Friend WithEvents AccountValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrencyValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PriceChoice As SilaStorePriceChoice
    Friend WithEvents SourceValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents SaveButton As DevExpress.XtraEditors.SimpleButton
End Class
