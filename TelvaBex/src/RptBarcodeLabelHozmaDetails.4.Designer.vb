Partial Class RptBarcodeLabelHozmaDetails
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
