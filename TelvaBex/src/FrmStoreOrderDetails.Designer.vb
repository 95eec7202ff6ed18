<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStoreOrderDetails
    Inherits DevExpress.XtraEditors.XtraForm

    'XtraForm overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreOrderDetails))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.OrderGroup = New DevExpress.XtraEditors.GroupControl()
        Me.OrderFields = New System.Windows.Forms.TableLayoutPanel()
        Me.OrderValue = New DevExpress.XtraEditors.TextEdit()
        Me.CustomerValue = New DevExpress.XtraEditors.TextEdit()
        Me.PhoneValue = New DevExpress.XtraEditors.TextEdit()
        Me.PaymentValue = New DevExpress.XtraEditors.TextEdit()
        Me.ShippingValue = New DevExpress.XtraEditors.TextEdit()
        Me.DiscountValue = New DevExpress.XtraEditors.TextEdit()
        Me.TotalValue = New DevExpress.XtraEditors.TextEdit()
        Me.LinesCountValue = New DevExpress.XtraEditors.TextEdit()
        Me.AddressValue = New DevExpress.XtraEditors.TextEdit()
        Me.NoteValue = New DevExpress.XtraEditors.MemoEdit()
        Me.LinesGroup = New DevExpress.XtraEditors.GroupControl()
        Me.LinesGrid = New DevExpress.XtraGrid.GridControl()
        Me.LinesView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColItemID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColItemName = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColQuantity = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColOrderPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColCurrentPrice = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | تفاصيل الطلب")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "بيانات الطلب الأصلي كما أرسله المتجر؛ راجع الفاتورة المحفوظة قبل الاعتماد.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'OrderGroup
        '
        Dim orderHeights() As Integer = New Integer() {34, 34, 34, 34, 34, 52}
        SilaStoreChrome.ConfigureGroup(Me.OrderGroup, "OrderGroup", "الطلب والعميل", orderHeights)
        '
        'OrderFields
        '
        SilaStoreChrome.ConfigurePairs(Me.OrderFields, "OrderFields", 2, 120, orderHeights)
        '
        'Fields
        '
        For Each field As DevExpress.XtraEditors.TextEdit In {Me.OrderValue, Me.CustomerValue, Me.PhoneValue, Me.PaymentValue, Me.ShippingValue, Me.DiscountValue, Me.TotalValue, Me.LinesCountValue, Me.AddressValue}
            field.Properties.ReadOnly = True
            field.TabStop = False
            field.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            field.Properties.Appearance.Options.UseTextOptions = True
        Next
        Me.OrderValue.Name = "OrderValue"
        Me.CustomerValue.Name = "CustomerValue"
        Me.PhoneValue.Name = "PhoneValue"
        Me.PaymentValue.Name = "PaymentValue"
        Me.ShippingValue.Name = "ShippingValue"
        Me.DiscountValue.Name = "DiscountValue"
        Me.TotalValue.Name = "TotalValue"
        Me.LinesCountValue.Name = "LinesCountValue"
        Me.AddressValue.Name = "AddressValue"
        Me.PaymentValue.ToolTip = "مرجع الدفع لا يثبت التحصيل."
        Me.PhoneValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PaymentValue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NoteValue.TabStop = False
        '
        'Placement
        '
        SilaStoreChrome.PlaceField(Me.OrderFields, "الطلب :", Me.OrderValue, 0, 0, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "العميل :", Me.CustomerValue, 1, 0, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "الهاتف :", Me.PhoneValue, 0, 1, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "مرجع الدفع :", Me.PaymentValue, 1, 1, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "الشحن :", Me.ShippingValue, 0, 2, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "الخصم :", Me.DiscountValue, 1, 2, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "الإجمالي الأصلي :", Me.TotalValue, 0, 3, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "عدد الأصناف :", Me.LinesCountValue, 1, 3, 1)
        SilaStoreChrome.PlaceField(Me.OrderFields, "عنوان التوصيل :", Me.AddressValue, 0, 4, 2)
        Me.NoteValue.Name = "NoteValue"
        Me.NoteValue.Properties.ReadOnly = True
        Me.NoteValue.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        SilaStoreChrome.PlaceField(Me.OrderFields, "ملاحظات العميل :", Me.NoteValue, 0, 5, 2)
        Me.OrderGroup.Controls.Add(Me.OrderFields)
        '
        'LinesGroup
        '
        SilaStoreChrome.ConfigureGroup(Me.LinesGroup, "LinesGroup", "الأصناف: سعر الطلب والسعر الحالي بعملة الطلب", Nothing)
        '
        'LinesGrid
        '
        SilaStoreChrome.ConfigureGrid(Me.LinesGrid, Me.LinesView, "LinesGrid", "LinesView", "")
        SilaStoreChrome.AddColumn(Me.LinesView, Me.ColItemID, "ColItemID", "ItemID", "رقم الصنف", 90, True)
        SilaStoreChrome.AddColumn(Me.LinesView, Me.ColItemName, "ColItemName", "ItemName", "الصنف", 260, True)
        SilaStoreChrome.AddColumn(Me.LinesView, Me.ColQuantity, "ColQuantity", "Quantity", "الكمية", 90, True)
        SilaStoreChrome.AddColumn(Me.LinesView, Me.ColOrderPrice, "ColOrderPrice", "OrderPrice", "سعر الطلب", 120, True)
        SilaStoreChrome.AddColumn(Me.LinesView, Me.ColCurrentPrice, "ColCurrentPrice", "CurrentPrice", "السعر الحالي", 140, True)
        Me.LinesGroup.Controls.Add(Me.LinesGrid)
        Me.Body.Controls.Add(Me.LinesGroup)
        Me.Body.Controls.Add(Me.OrderGroup)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'Commands
        '
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New Control() {}, New Control() {})
        '
        'FrmStoreOrderDetails
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreOrderDetails", "المتجر الإلكتروني | تفاصيل الطلب", New Size(940, 640), New Size(820, 560))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        CType(Me.LinesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LinesGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents OrderGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OrderFields As TableLayoutPanel
    Friend WithEvents OrderValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CustomerValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PhoneValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PaymentValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ShippingValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DiscountValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TotalValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LinesCountValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AddressValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents NoteValue As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LinesGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LinesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LinesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColQuantity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColOrderPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCurrentPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
End Class
