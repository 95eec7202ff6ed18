Partial Public Class RptManufacturingInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
