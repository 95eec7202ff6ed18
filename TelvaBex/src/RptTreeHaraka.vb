' Declares an empty public class, importing the DevExpress XtraReports UI namespace.
Imports DevExpress.XtraReports.UI

Public Class RptTreeHaraka

End Class
