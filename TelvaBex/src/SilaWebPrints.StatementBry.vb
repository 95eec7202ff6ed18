Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports DevExpress.XtraReports.UI
Imports DevExpress.Drawing
Imports DevExpress.XtraPrinting
Partial Public NotInheritable Class SilaWebPrints

End Class
