Partial Class RptShiftAllDetailsA4
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
