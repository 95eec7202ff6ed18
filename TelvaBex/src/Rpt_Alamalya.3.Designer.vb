Partial Class Rpt_Alamalya
    Inherits DevExpress.XtraReports.UI.XtraReport

End Class
