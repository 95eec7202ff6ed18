' Plain data holder for one failure: four string properties, each starting as an empty string
' rather than Nothing.
Imports DevExpress.Data.Filtering
Imports DevExpress.Utils
Imports DevExpress.XtraReports.UI
Imports System.Drawing.Printing

Public NotInheritable Class SilaFailureRecord
    Public Property Reference As String = ""
    Public Property Text As String = ""
    Public Property FilePath As String = ""
    Public Property SaveFailure As String = ""
End Class
