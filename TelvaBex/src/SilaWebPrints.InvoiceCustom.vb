Imports DevExpress.XtraReports.UI

Partial Public NotInheritable Class SilaWebPrints

End Class
