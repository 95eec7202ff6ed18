<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStoreOrders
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreOrders))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.OrdersGrid = New DevExpress.XtraGrid.GridControl()
        Me.OrdersView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ColOrderID = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColState = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColStatus = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColErrorCode = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColPreliminaryNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColSalesNo = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ColUpdatedAt = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.ApproveButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ApprovePriceButton = New DevExpress.XtraEditors.SimpleButton()
        Me.InvoiceButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DetailsButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ReviewButton = New DevExpress.XtraEditors.SimpleButton()
        Me.DeliverButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CancelOrderButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RefreshButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OrdersView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaStoreChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | طلبات المتجر")
        '
        'DescriptionLabel
        '
        SilaStoreChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "كل طلب يصل عرض سعر لا يحجز المخزون؛ «اعتماد» يحوّله إلى فاتورة مبيعات واحدة ويبلغ المتجر.")
        '
        'Body
        '
        SilaStoreChrome.ConfigureBody(Me.Body, "Body")
        '
        'OrdersGrid
        '
        SilaStoreChrome.ConfigureGrid(Me.OrdersGrid, Me.OrdersView, "OrdersGrid", "OrdersView", "ابحث برقم الطلب أو الحالة")
        '
        'OrdersView
        '
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColOrderID, "ColOrderID", "OrderID", "طلب المتجر", 140, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColState, "ColState", "State", "المعالجة في سيلا", 130, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColStatus, "ColStatus", "Status", "حالة الطلب", 120, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColPreliminaryNo, "ColPreliminaryNo", "PreliminaryNo", "المبدئية", 100, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColSalesNo, "ColSalesNo", "SalesNo", "المبيعات", 100, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColErrorCode, "ColErrorCode", "ErrorCode", "سبب التعثر", 220, True)
        SilaStoreChrome.AddColumn(Me.OrdersView, Me.ColUpdatedAt, "ColUpdatedAt", "UpdatedAt", "آخر تحديث", 140, True)
        Me.ColUpdatedAt.DisplayFormat.FormatType = Global.DevExpress.Utils.FormatType.DateTime
        Me.ColUpdatedAt.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        Me.Body.Controls.Add(Me.OrdersGrid)
        '
        'StatusLabel
        '
        SilaStoreChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'ApproveButton
        '
        SilaStoreChrome.ConfigureCommand(Me.ApproveButton, "ApproveButton", "اعتماد", "اعتماد المبدئية كفاتورة مبيعات وإبلاغ المتجر", "ApproveSvg", resources, 112)
        '
        'ApprovePriceButton
        '
        SilaStoreChrome.ConfigureCommand(Me.ApprovePriceButton, "ApprovePriceButton", "اعتماد السعر", "اعتماد الطلب بسعر الفاتورة بعد مراجعته رغم اختلاف السعر الحالي", "PriceSvg", resources, 112)
        '
        'InvoiceButton
        '
        SilaStoreChrome.ConfigureCommand(Me.InvoiceButton, "InvoiceButton", "الفاتورة", "فتح المبدئية أو فاتورة المبيعات", "InvoiceSvg", resources, 112)
        '
        'DetailsButton
        '
        SilaStoreChrome.ConfigureCommand(Me.DetailsButton, "DetailsButton", "التفاصيل", "بيانات العميل والأصناف والأسعار الحالية", "DetailsSvg", resources, 112)
        '
        'ReviewButton
        '
        SilaStoreChrome.ConfigureCommand(Me.ReviewButton, "ReviewButton", "مراجعة", "وضع الطلب تحت المراجعة وإبلاغ المتجر", "ReviewSvg", resources, 112)
        '
        'DeliverButton
        '
        SilaStoreChrome.ConfigureCommand(Me.DeliverButton, "DeliverButton", "تم التسليم", "تسجيل تسليم الطلب وإبلاغ المتجر", "DeliverSvg", resources, 112)
        '
        'CancelOrderButton
        '
        SilaStoreChrome.ConfigureCommand(Me.CancelOrderButton, "CancelOrderButton", "إلغاء", "إلغاء المبدئية وإبلاغ المتجر", "CancelSvg", resources, 112)
        '
        'RefreshButton
        '
        SilaStoreChrome.ConfigureCommand(Me.RefreshButton, "RefreshButton", "تحديث", "إعادة قراءة الطلبات (F5)", "RefreshSvg", resources, 112)
        '
        'Commands
        '
        SilaStoreChrome.ConfigureRail(Me.Commands, "Commands", New System.Windows.Forms.Control() {Me.ApproveButton, Me.ApprovePriceButton, Me.InvoiceButton, Me.DetailsButton, Me.ReviewButton, Me.DeliverButton, Me.CancelOrderButton}, New System.Windows.Forms.Control() {Me.RefreshButton})
        '
        'FrmStoreOrders
        '
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreOrders", "المتجر الإلكتروني | طلبات المتجر", New System.Drawing.Size(1100, 620), New System.Drawing.Size(1080, 520))
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.KeyPreview = True
        CType(Me.OrdersView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OrdersGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents OrdersGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OrdersView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColOrderID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColErrorCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPreliminaryNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSalesNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUpdatedAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ApproveButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ApprovePriceButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InvoiceButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DetailsButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReviewButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DeliverButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CancelOrderButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents RefreshButton As DevExpress.XtraEditors.SimpleButton
End Class
