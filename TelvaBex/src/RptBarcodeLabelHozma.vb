' Brings the DevExpress XtraReports UI types into scope for this class.
Imports DevExpress.XtraReports.UI

Public Class RptBarcodeLabelHozma
End Class
