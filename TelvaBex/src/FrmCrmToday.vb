' Declares a DevExpress XtraForm subclass whose fields hold one DataSet, nine Boolean flags and
' one Long; until assigned they hold Nothing, False and 0.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

    Dim fileData As System.Data.DataSet
    Dim loading As Boolean
    Dim formatted As Boolean
    Dim routeLoaded As Boolean
    Dim collectionsLoaded As Boolean
    Dim teamLoaded As Boolean
    Dim routeUsersLoaded As Boolean
    Dim routeBusy As Boolean
    Dim pendingRouteUser As Long
    Dim extraFormatted As Boolean

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

End Class
