' Declares a public class whose body here holds no members.
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI

Public Class RptBarcodeMezanSize
End Class
