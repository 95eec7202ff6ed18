''' <summary>
''' Bundles a user number, a legacy data row and a permission snapshot so permission checks can
''' handle the signed-in user and other users the same way. The constructor is private, so instances
''' come from the two shared factories. Current reads the signed-in user's number and row and defers
''' snapshot evaluation. ForUser wraps a snapshot the caller already holds. Either way, the snapshot
''' is fetched on the first read of Snapshot and then cached.
''' </summary>
Friend NotInheritable Class SilaPermissionSubject
    Private ReadOnly SnapshotLoader As Func(Of SilaPermissionSnapshot)
    ''' <summary>
    ''' Stays Nothing until Snapshot is first read; if the loader returns Nothing, the loader runs
    ''' again on the next read.
    ''' </summary>
    Private LoadedSnapshot As SilaPermissionSnapshot

    Private Sub New(userNumber As Long, legacyDataRow As DataRow, currentUser As Boolean, loader As Func(Of SilaPermissionSnapshot))
        Me.UserNo = userNumber
        Me.LegacyRow = legacyDataRow
        Me.IsCurrentUser = currentUser
        SnapshotLoader = loader
    End Sub

    Public ReadOnly Property UserNo As Long
    Public ReadOnly Property LegacyRow As DataRow
    Public ReadOnly Property IsCurrentUser As Boolean

    Public ReadOnly Property Snapshot As SilaPermissionSnapshot
        Get
            If LoadedSnapshot Is Nothing Then
                LoadedSnapshot = SnapshotLoader()
            End If

            Return LoadedSnapshot
        End Get
    End Property

    ''' <summary>
    ''' Returns False when there is no row or the row belongs to no table, so callers can probe
    ''' optional legacy columns.
    ''' </summary>
    Public Function HasLegacyColumn(fieldName As String) As Boolean
        Return LegacyRow IsNot Nothing AndAlso
               LegacyRow.Table IsNot Nothing AndAlso
               LegacyRow.Table.Columns.Contains(fieldName)
    End Function

    ''' <summary>
    ''' Each call builds a new subject with its own cache, so CurrentSnapshot runs again on the
    ''' first Snapshot read of every instance.
    ''' </summary>
    Public Shared Function Current() As SilaPermissionSubject
        Return New SilaPermissionSubject(VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
                                         TelvaBexModule.UserDr,
                                         currentUser:=True,
                                         loader:=AddressOf SilaPermissionEvaluator.CurrentSnapshot)
    End Function

    Public Shared Function ForUser(userNo As Long, legacyRow As DataRow, snapshot As SilaPermissionSnapshot) As SilaPermissionSubject
        Return New SilaPermissionSubject(userNo,
                                         legacyRow,
                                         currentUser:=False,
                                         loader:=Function() snapshot)
    End Function
End Class
