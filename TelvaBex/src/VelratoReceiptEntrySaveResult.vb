' Holds the identifiers for a saved receipt entry; CapturedPrintSource is Friend and is skipped by
' Newtonsoft.Json serialization.
Imports System.Data.SqlClient
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

Public Class VelratoReceiptEntrySaveResult

    <Newtonsoft.Json.JsonIgnore>
    Friend CapturedPrintSource As String

    Public Property EsalID As Integer
    Public Property DocumentNo As String
    Public Property DocumentType As Integer
    Public Property QaidID As Integer

End Class
