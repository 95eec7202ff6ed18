''' <summary>One object the reset wipe handled, for the report window.</summary>
Public NotInheritable Class VelratoBranchResetItem
    Public Property Number As Integer
    ''' <summary>
    ''' Text properties start empty, so a new item never hands Nothing to the report window.
    ''' </summary>
    Public Property Kind As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property Detail As String = String.Empty
    ''' <summary>True once the object was removed.</summary>
    Public Property Removed As Boolean
    ''' <summary>When Removed is False, why it could not be removed.</summary>
    Public Property Failure As String = String.Empty
End Class

''' <summary>
''' Everything the local-data wipe needs, gathered by the calling form.
''' </summary>
Public NotInheritable Class VelratoBranchResetOptions
    ''' <summary>The opened company database the local copy serves.</summary>
    Public Property CompanyDatabase As String = String.Empty
    ''' <summary>Server that holds the local copy.</summary>
    Public Property LocalServer As String = String.Empty
    ''' <summary>The branch&#39;s own local copy database.</summary>
    Public Property LocalDatabase As String = String.Empty
    ''' <summary>A connection able to reach the local copy database.</summary>
    Public Property LocalAdminConnection As String = String.Empty
    ''' <summary>A connection to the company database itself.</summary>
    Public Property CompanyConnection As String = String.Empty
    ''' <summary>The branch being reset.</summary>
    Public Property BranchId As Integer
    ''' <summary>Folder for the backup of the local copy database.</summary>
    Public Property BackupFolder As String = String.Empty
    ''' <summary>True to skip the cloud delete.</summary>
    Public Property SkipCloud As Boolean
End Class

''' <summary>Outcome of one reset wipe, for the report window.</summary>
Public NotInheritable Class VelratoBranchResetResult
    ''' <summary>
    ''' Ok is set on its own and is not derived from RemovedCount or PendingItems.
    ''' </summary>
    Public Property Ok As Boolean
    ''' <summary>
    ''' Starts as an empty list, so a new result reports zero removed and no pending items.
    ''' </summary>
    Public Property Items As New List(Of VelratoBranchResetItem)
    ''' <summary>Backup folder that holds the copy of the data.</summary>
    Public Property BackupFolder As String = String.Empty
    ''' <summary>One short summary line for the results window.</summary>
    Public Property Line As String = String.Empty
    ''' <summary>Set only when the wipe could not start at all.</summary>
    Public Property Failure As String = String.Empty
    ''' <summary>
    ''' Recounted from Items on every read.
    ''' </summary>
    Public ReadOnly Property RemovedCount As Integer
        Get
            Return Items.Where(Function(i) i.Removed).Count()
        End Get
    End Property
    ''' <summary>The items that were not removed.</summary>
    Public ReadOnly Property PendingItems As List(Of VelratoBranchResetItem)
        Get
            ' Returns a new list on every read, so adding to or removing from it leaves Items
            ' unchanged.
            Return Items.Where(Function(i) Not i.Removed).ToList()
        End Get
    End Property
End Class
