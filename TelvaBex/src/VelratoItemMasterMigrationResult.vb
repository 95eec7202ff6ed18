''' <summary>
''' Outcome records for an item-master migration run. Each item record holds an item's legacy and
''' normalized display names, its status and a message.
''' </summary>
Public Class VelratoItemMasterMigrationItemResult
    Public Property ItemID As Long
    Public Property LegacyDisplayName As String
    Public Property NormalizedDisplayName As String
    Public Property Status As SilaItemMasterMigrationStatus
    Public Property Message As String
End Class

''' <summary>
''' Per-run totals, with one VelratoItemMasterMigrationItemResult per item in Items.
''' </summary>
Public Class VelratoItemMasterMigrationResult
    Public Property Status As SilaItemMasterMigrationStatus
    Public Property MigratedCount As Integer
    Public Property SkippedCount As Integer
    Public Property FailedCount As Integer
    ''' <summary>
    ''' Message and Items start initialized, so a new result has "" and an empty list rather than
    ''' Nothing.
    ''' </summary>
    Public Property Message As String = ""
    Public Property Items As New List(Of VelratoItemMasterMigrationItemResult)
End Class
