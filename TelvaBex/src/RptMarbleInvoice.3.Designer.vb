Partial Class RptMarbleInvoice
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
