Partial Class RptAdmissionFile
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
